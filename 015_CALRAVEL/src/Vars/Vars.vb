Imports System.Threading
Imports CALRAVEL.Nodes.Devices

Namespace Vars
''' <summary>
''' Thread-safe collection of Var keyed by VarAddress.FullAddress. The indexer and ItemFromID fall
''' back to an added variable on a connected device when the main device is disconnected.
''' </summary>
Public Class Vars
    Implements IEnumerable
    ''' <summary>
    ''' Keys are full address strings. Lookups by key in a VB Collection ignore case.
    ''' </summary>
    Private m_CollVars As New Collection
    ''' <summary>
    ''' Adds and lookups all take the lock exclusively: a lookup never sees an add half done, and no
    ''' two threads walk the Collection at once (Mono's Collection enumerators are not thread-safe).
    ''' </summary>
    Private ReadOnly _oLock As ReaderWriterLockSlim = New ReaderWriterLockSlim()

    Public ReadOnly Property Count As Integer
        Get
            Return m_CollVars.Count
        End Get

    End Property

    Sub Remove(ByVal TheVarAddress As VarAddress)
        _oLock.EnterWriteLock()
        Try
            m_CollVars.Remove(TheVarAddress.FullAddress)
        Finally
            _oLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' If the address is already present, this returns the existing Var and TheParent is not used.
    ''' The check and the insert happen under one write lock, so two threads cannot both add the
    ''' same key.
    ''' </summary>
    Function Add(ByVal TheParent As Device, ByVal TheVarAddress As VarAddress) As Var
        Dim key As String = TheVarAddress.FullAddress
        _oLock.EnterWriteLock()
        Try
            Dim v As Var
            If m_CollVars.Contains(key) Then
                v = m_CollVars(key)
            Else
                v = New Var(TheParent, TheVarAddress)
                m_CollVars.Add(v, key)
            End If
            Return v
        Finally
            _oLock.ExitWriteLock()
        End Try
    End Function

    ''' <summary>
    ''' Aggiunge una variabile alla collezione
    ''' </summary>
    ''' <param name="TheVar">Variabile da aggiungere</param>
    ''' <remarks>La variabile viene aggiunta soltanto alla collezione, occorre notare che il parametro var è anche membro di un device; quidni diventerà una variabile valida soltanto se il device che la gestisce è attivo. SE il device che la gestisce è omonimo a quello di una variabile già esistente non verrà aggiunta</remarks>
    Public Sub Add(TheVar As Var)
        ' Unlike the other Add, a duplicate key is dropped without notice and the caller's Var is
        ' not stored.
        _oLock.EnterWriteLock()
        Try
            Dim key As String = TheVar.Address.FullAddress
            If Not m_CollVars.Contains(key) Then
                m_CollVars.Add(TheVar, key)
            End If
        Finally
            _oLock.ExitWriteLock()
        End Try
    End Sub

    Function Contains(ByVal TheFullAddress As String) As Boolean
        _oLock.EnterWriteLock()
        Try
            Return (m_CollVars.Contains(TheFullAddress))
        Finally
            _oLock.ExitWriteLock()
        End Try
    End Function

    ''' <summary>
    ''' Fallback order: the main var if its device is connected, then the first var in AddedVarsList
    ''' whose device is connected, otherwise the main var even though it is disconnected.
    ''' </summary>
    Default Public ReadOnly Property Item(TheFullAddress As String) As Var
        Get
            _oLock.EnterWriteLock()
            Try
                ' A missing key throws from the Collection instead of returning Nothing.
                Dim v As Var = m_CollVars(TheFullAddress)

                If v Is Nothing OrElse Not v.HasAddedVariables Then
                    ' variabile non trovata
                    Return v
                End If

                If v.Parent.GetDeviceConnected() Then
                    ' la variabile principale è disponibile
                    Return v
                End If

                For Each ve As Var In v.AddedVarsList
                    If ve.Parent.GetDeviceConnected Then
                        Return ve
                    End If
                Next

                ' questo è l'ultimo tentativo; ritorno la variabile principale
                Return v
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored main Var with no fallback to added variables.
    ''' </summary>
    Public ReadOnly Property ItemWithoutAddedVariables(TheFullAddress As String) As Var
        Get
            _oLock.EnterWriteLock()
            Try
                Return m_CollVars(TheFullAddress)
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Linear scan on Address.ID where the first match wins, so duplicate IDs resolve to the
    ''' earliest-added Var. An unknown ID throws ERR_INVALID_FIELD_VAL instead of returning Nothing.
    ''' </summary>
    Public ReadOnly Property ItemFromID(ByVal TheID As String) As Var
        Get
            _oLock.EnterWriteLock()
            Try
                For Each V As Var In m_CollVars
                    If V.Address.ID = TheID Then
                        If Not V.HasAddedVariables Then
                            Return V
                        End If

                        If V.Parent.GetDeviceConnected() Then
                            ' la variabile principale è disponibile
                            Return V
                        End If

                        For Each ve As Var In V.AddedVarsList
                            If ve.Parent.GetDeviceConnected Then
                                Return ve
                            End If
                        Next

                        ' ritorno la variabile principale
                        Return V
                    End If
                Next

                Throw New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_INVALID_FIELD_VAL, "La variabile con Enum " & TheID.ToString & " non esiste")

            Finally
                ' The read lock is released here also when the not-found exception is thrown.
                _oLock.ExitWriteLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same scan as ItemFromID but always returns the main Var.
    ''' </summary>
    Public ReadOnly Property ItemFromIDWithoutAddedVariables(ByVal TheID As String) As Var
        Get
            _oLock.EnterWriteLock()
            Try
                For Each V As Var In m_CollVars
                    If V.Address.ID = TheID Then
                        Return V
                    End If
                Next

                Throw New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_INVALID_FIELD_VAL, "La variabile con Enum " & TheID.ToString & " non esiste")

            Finally
                _oLock.ExitWriteLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' This Integer overload matches Address.EnumID instead of Address.ID and uses the same
    ''' fallback order.
    ''' </summary>
    Public ReadOnly Property ItemFromID(ByVal TheID As Integer) As Var
        Get
            _oLock.EnterWriteLock()
            Try
                For Each V As Var In m_CollVars
                    If V.Address.EnumID = TheID Then
                        If Not V.HasAddedVariables Then
                            Return V
                        End If

                        If V.Parent.GetDeviceConnected() Then
                            ' la variabile principale è disponibile
                            Return V
                        End If

                        For Each ve As Var In V.AddedVarsList
                            If ve.Parent.GetDeviceConnected Then
                                Return ve
                            End If
                        Next

                        ' ritorno la variabile principale
                        Return V
                    End If
                Next

                Throw New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_INVALID_FIELD_VAL, "La variabile con Enum " & TheID.ToString & " non esiste")

            Finally
                _oLock.ExitWriteLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Matches on EnumID and returns the main Var with no fallback.
    ''' </summary>
    Public ReadOnly Property ItemFromIDWithoutAddedVariables(ByVal TheID As Integer) As Var
        Get
            _oLock.EnterWriteLock()
            Try
                For Each V As Var In m_CollVars
                    If V.Address.EnumID = TheID Then
                        Return V
                    End If
                Next

                Throw New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_INVALID_FIELD_VAL, "La variabile con Enum " & TheID.ToString & " non esiste")

            Finally
                _oLock.ExitWriteLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Ritorna il ciclatore della collezione vars, richiesto da IEnumerable
    ''' </summary>
    ''' <remarks>Prima di iniziare a ciclare la collezione è necessario fare un 
    ''' lock per evitare letture mentre viene modificata.
    ''' A causa di problemi di deadlock e perdita della periodicità dei timer
    ''' il lock viene effettuato soltanto durante la richiesta dell'enumeratore,
    ''' l'accesso alla collezione durante la lettura potrebbe pertanto portare
    ''' ad un errore di integrità per aggiunta/rimozione da parte di un altro 
    ''' thread</remarks>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        _oLock.EnterWriteLock()
        Try
            Return m_CollVars.GetEnumerator
        Finally
            _oLock.ExitWriteLock()
        End Try

    End Function
End Class
End Namespace

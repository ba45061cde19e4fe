' Handles datalogger data as queues of DLBlock objects. DLBlocks is a lock-protected FIFO with a
' non-blocking Read check and a Dequeue that throws when the queue is empty. DLMultiBlocks keys a
' variable, its driver interface and a block by the same ID, and can write a block to a file or
' load one from a file. Datalogger belongs to one variable. It persists its last logging start,
' EEPROM index and next event time in the settings of the object three Parent levels above, under
' the variable's full friendly address.
Namespace Vars.Datalogger
    ''' <summary>
    ''' Exercises the queues. Because dt accumulates, the five blocks are offset 1, 3, 6, 10 and 15
    ''' minutes from the start. Each block gets entries at 1 to 5 seconds after its own time, with
    ''' values 1 to 5.
    ''' </summary>
    Class Testclass
        Public Shared Sub Test()
            Dim dt As DateTime = DateTime.Now
            Dim blocks As New DLBlocks

            For b As Integer = 1 To 5
                dt = dt.AddMinutes(b)
                Dim block As New StruttureDati.Datalogger.DLBlock(dt, b)

                For d As Integer = 1 To 5
                    block.Enqueue(New StruttureDati.Datalogger.DLEntry(dt.AddSeconds(d), d))
                Next

                blocks.Enqueue(block)
            Next

            ' Read is checked before each Dequeue so the empty-queue exception is never reached
            ' while draining.
            Do While blocks.Read
                Dim block As StruttureDati.Datalogger.DLBlock = blocks.Dequeue
                Do While block.Read
                    block.Dequeue()
                Loop
            Loop

        End Sub
    End Class

    Public Class DLBlocks
        Private _oLock As New Threading.ReaderWriterLockSlim
        Private _queue As New Queue(Of StruttureDati.Datalogger.DLBlock)
        Friend Sub Enqueue(ByVal block As StruttureDati.Datalogger.DLBlock)
            ' A Nothing block is ignored without raising an error.
            If block IsNot Nothing Then
                _oLock.EnterWriteLock()
                Try
                    _queue.Enqueue(block)
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Takes the write lock because dequeuing changes the queue. When the queue is empty it
        ''' throws a CALRAVELException with ERR_INVALID_FIELD_VAL instead of the queue's own
        ''' exception.
        ''' </summary>
        Public Function Dequeue() As StruttureDati.Datalogger.DLBlock
            _oLock.EnterWriteLock()
            Try
                If _queue.Count > 0 Then
                    Return _queue.Dequeue
                Else
                    Throw New CALRAVEL.Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_INVALID_FIELD_VAL, "Datalogger is empty.")
                End If
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Function

        ''' <summary>
        ''' Only reports whether a block is waiting. It never removes one.
        ''' </summary>
        Public Function Read() As Boolean
            _oLock.EnterReadLock()
            Try
                Return _queue.Count > 0
            Finally
                _oLock.ExitReadLock()
            End Try
        End Function
    End Class

    ''' <summary>
    ''' The three keyed lists use the same ID for one device. Subclasses fill them in BuildBlocks
    ''' and persist them in SaveBlocks.
    ''' </summary>
    Public MustInherit Class DLMultiBlocks(Of T)
        Protected _kpVar As New ZabutLegacy.Adranon.KeyedList(Of T, CALRAVEL.Vars.Var)
        Protected _kpVarITD As New ZabutLegacy.Adranon.KeyedList(Of T, CALRAVEL.Vars.Internal.iVarToDriver)
        Protected _kpBl As New ZabutLegacy.Adranon.KeyedList(Of T, StruttureDati.Datalogger.DLBlock)

        Public MustOverride Sub BuildBlocks(startDateTime As DateTime, interval As Double)

        Public MustOverride Sub SaveBlocks()

        Public Function Var(ID As T) As CALRAVEL.Vars.Var
            Return _kpVar(ID)
        End Function
        Public Function VarITD(ID As T) As CALRAVEL.Vars.Internal.iVarToDriver
            Return _kpVarITD(ID)
        End Function
        Public Function Block(ID As T) As StruttureDati.Datalogger.DLBlock
            Return _kpBl(ID)
        End Function

        ''' <summary>
        ''' The ID must already have a block. Any successful call sets DataWasEnqueued, and nothing
        ''' in this class resets it.
        ''' </summary>
        Public Sub AddEntry(ID As T, [time] As DateTime, value As Object)
            _kpBl(ID).Enqueue(New StruttureDati.Datalogger.DLEntry([time], value))
            _dataWasEnqueued = True
        End Sub

        Private _dataWasEnqueued As Boolean
        Public ReadOnly Property DataWasEnqueued As Boolean
            Get
                Return _dataWasEnqueued
            End Get
        End Property


        ''' <summary>
        ''' Carica da file un Block associato a un dispositivo 
        ''' </summary>
        ''' <param name="ID"></param>
        ''' <param name="filename"></param>
        Public Sub ReadFromFile(ID As T, filename As String)
            ' Removing the old entry first means the ID is not present when Add runs, so reloading
            ' replaces the block.
            If _kpBl.ContainsKey(ID) Then _kpBl.Remove(ID)
            Dim block As StruttureDati.Datalogger.DLBlock = Nothing
            ZabutLegacy.Adranon.BinSerializeEx.ObjectReadFromFile(block, filename)
            _kpBl.Add(ID, block)
        End Sub

        ''' <summary>
        ''' Salva su file il blocco associato a un dispositivo
        ''' </summary>
        ''' <param name="ID"></param>
        ''' <param name="filename"></param>
        Public Sub SaveToFile(ID As T, filename As String)
            ZabutLegacy.Adranon.BinSerializeEx.ObjectSaveToFile(_kpBl(ID), filename)
        End Sub


        Public Sub New(vars As Vars)

        End Sub
    End Class

    ''' <summary>
    ''' Per-variable datalogger state. The three Last* values are written to the settings only when
    ''' they actually change.
    ''' </summary>
    Public Class Datalogger
        Private _parent As Var
        Private _downloadInterval As Double
        Private _SamplesToDownloadByNetRequest As Integer
        Private _eepromMemoryThresholdToResetDevice As Integer
        Private _syncDeviceWithPCAfterDownload As Boolean
        Private _enabled As Boolean
        Private _blocks As New DLBlocks


        Friend Property LastStartLoggingDateTime As DateTime
            Get
                Return _lastStartLoggingDateTime
            End Get
            Set(value As DateTime)
                ' Equal values cause no settings write, so repeated assignments of the same value
                ' cost nothing.
                If _lastStartLoggingDateTime <> value Then
                    _lastStartLoggingDateTime = value
                    _parent.Parent.Parent.Parent.Settings.SetVal(_parent.Address.FullFriendlyAddress, _settingLastStartLoggingDateTime, _lastStartLoggingDateTime)
                End If
            End Set
        End Property
        Private _lastStartLoggingDateTime As DateTime
        Friend Property LastEEPROMIndex As Integer
            Get
                Return _lastEEPROMIndex
            End Get
            Set(value As Integer)
                If _lastEEPROMIndex <> value Then
                    _lastEEPROMIndex = value
                    _parent.Parent.Parent.Parent.Settings.SetVal(_parent.Address.FullFriendlyAddress, _settingLastEEPROMIndex, _lastEEPROMIndex)
                End If
            End Set
        End Property
        Private _lastEEPROMIndex As Integer
        Friend Property LastNextEventTime As String         'Non DateTime!!! Mancano i secondi
            Get
                Return _lastNextEventTime
            End Get
            Set(value As String)
                If _lastNextEventTime <> value Then
                    _lastNextEventTime = value
                    _parent.Parent.Parent.Parent.Settings.SetVal(_parent.Address.FullFriendlyAddress, _settingLastNextEventTime, _lastNextEventTime)
                End If
            End Set
        End Property
        Private _lastNextEventTime As String


        ''' <summary>
        ''' Intervallo di aggiornamento (in minuti)
        ''' </summary>
        ''' <returns></returns>
        Public Property DownloadInterval As Double
            Get
                Return _downloadInterval
            End Get
            Set(value As Double)
                ' A changed interval is also copied to the parent variable's
                ' DataloggerDownloadInterval.
                If _downloadInterval <> value Then
                    _downloadInterval = value
                    _parent.DataloggerDownloadInterval = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' Definisce il numero di campioni da richiedere a ogni richiesta di NETWORK (definizione del Task modificata dal driver)
        ''' al Task per la lettura remota del datalogger 
        ''' </summary>
        ''' <returns></returns>
        Public Property SamplesToDownloadByNetRequest As Integer
            Get
                Return _SamplesToDownloadByNetRequest
            End Get
            Set(value As Integer)
                _SamplesToDownloadByNetRequest = value
            End Set
        End Property
        ''' <summary>
        ''' Definisce il valore minimo di memoria EEPROM che deve essere raggiunta per effettuare il reset della memoria 
        ''' </summary>
        ''' <returns></returns>
        Public Property EepromMemoryThresholdToResetDevice As Integer
            Get
                Return _eepromMemoryThresholdToResetDevice
            End Get
            Set(value As Integer)
                _eepromMemoryThresholdToResetDevice = value
            End Set
        End Property

        Public Property SyncDeviceWithPCAfterDownload As Boolean
            Get
                Return _syncDeviceWithPCAfterDownload
            End Get
            Set(value As Boolean)
                _syncDeviceWithPCAfterDownload = value
            End Set
        End Property

        ''' <summary>
        ''' Indica se il dispositivo è attivo (True) o sospeso (False)
        ''' </summary>
        ''' <returns></returns>
        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                ' Turning logging on reloads the three saved values, with defaults, directly into
                ' the fields, which bypasses the setters and so writes nothing back. If one read
                ' fails, the values read before it are kept and the rest are left unchanged.
                If value Then
                    Dim s As ZabutLegacy.Batia.SettingsBase = Me._parent.Parent.Parent.Parent.Settings
                    Try
                        _lastStartLoggingDateTime = DirectCast(s.GetVal(_parent.Address.FullFriendlyAddress, _settingLastStartLoggingDateTime, CDate("01/01/2000")), DateTime)
                        _lastEEPROMIndex = DirectCast(s.GetVal(_parent.Address.FullFriendlyAddress, _settingLastEEPROMIndex, 0), Integer)
                        _lastNextEventTime = DirectCast(s.GetVal(_parent.Address.FullFriendlyAddress, _settingLastNextEventTime, ""), String)
                    Catch ex As Exception
                        'Non ci sono impostazioni
                    End Try
                    s = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' Blocchi di datalogger
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Blocks As DLBlocks
            Get
                Return _blocks
            End Get
        End Property

        Private _settingLastStartLoggingDateTime As String
        Private _settingLastEEPROMIndex As String
        Private _settingLastNextEventTime As String

        ''' <summary>
        ''' The setting key names are set here, before any property setter can use them.
        ''' </summary>
        Friend Sub New(ByVal TheParent As Var)
            Me._parent = TheParent
            _settingLastStartLoggingDateTime = "Start_Logging_Time"
            _settingLastEEPROMIndex = "EEPROM_Index"
            _settingLastNextEventTime = "Next_Event_Time"
        End Sub
    End Class
End Namespace

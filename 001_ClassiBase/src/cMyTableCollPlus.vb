Imports System.Data.Common
''' <summary>
''' A base for collections of T1 keyed by T2 that load from SelectQuery and save through DeleteQuery
''' and StoredProcedure. Every method returns False and stores the exception in mMyEx instead of
''' throwing.
''' </summary>
<Serializable()>
Public MustInherit Class cMyTableCollPlus(Of T1 As {IMyCollObj(Of T2), New}, T2 As IComparable)
    Inherits cMyTableColl(Of T1, T2)
    Implements IMyTableCollPlus(Of T1, T2)

#Region "Implements IMyTableCollPlus"

    Public ReadOnly Property ExMessage As String Implements IMyTableCollPlus(Of T1, T2).ExMessage
        Get
            ' No recorded error gives an empty string rather than Nothing. A successful call does
            ' not reset mMyEx, so check the Boolean result before reading this.
            If mMyEx Is Nothing Then
                Return ""
            Else
                Return mMyEx.Message
            End If
        End Get
    End Property

    Public ReadOnly Property MyEx() As Exception Implements IMyTableCollPlus(Of T1, T2).MyEx
        Get
            Return mMyEx
        End Get
    End Property

    ''' <summary>
    ''' query utilizzata per la funzione CaricaDati
    ''' </summary>
    Public Property SelectQuery As String Implements IMyTableCollPlus(Of T1, T2).SelectQuery
        Get
            Return mSelectQuery
        End Get
        Set(value As String)
            mSelectQuery = value
        End Set
    End Property

    ''' <summary>
    ''' query utilizzata per la funzione SalvaDati
    ''' </summary>
    ''' <remarks>
    ''' se non vuota la funzione SalvaDati fara' prima una
    ''' cancellazione completa, ed andra' a reinserire tutti i record
    ''' </remarks>
    Public Property DeleteQuery As String Implements IMyTableCollPlus(Of T1, T2).DeleteQuery
        Get
            Return mDeleteQuery
        End Get
        Set(value As String)
            mDeleteQuery = value
        End Set
    End Property

    ''' <summary>
    ''' stored procedure utilizzata dalla funzione salvadati per memorizzare
    ''' les valeurs delle proprieta'
    ''' </summary>
    Public Property StoredProcedure As String Implements IMyTableCollPlus(Of T1, T2).StoredProcedure
        Get
            Return mStoredProcedure
        End Get
        Set(value As String)
            mStoredProcedure = value
        End Set
    End Property

#End Region
#Region "helper fields"
    Protected mMyEx As Exception
    Private mSelectQuery As String = ""      ' query utilizzata per la funzione CaricaDati
    Private mDeleteQuery As String = ""      ' query utilizzata per la funzione SalvaDati
    ' se non vuota la funzione SalvaDati fara' prima una
    ' cancellazione completa, ed andra' a reinserire tutti i record
    Private mStoredProcedure As String = ""  ' stored procedure utilizzata dalla funzione salvadati
    ' per memorizzare les valeurs delle proprieta'
#End Region

    ''' <summary>
    ''' carica dal database
    ''' </summary>
    ''' <remarks>
    ''' la stringa <see cref="SelectQuery"/> deve restituire lo stesso numero
    ''' e la stessa tipologia di campi che la funzione overload <see cref="RiempiCampi"/>
    ''' si aspetta
    '''</remarks>
    Public Overridable Overloads Function CaricaDati() As Boolean Implements IMyTableCollPlus(Of T1, T2).CaricaDati
        ' mOk never changes; every failure path returns False directly.
        Dim mOk As Boolean = True

        Using cnn As DbConnection = DbFactory.GetConnection(mConnStr)

            ' Open is caught on its own so a connection failure returns False before any item is
            ' cleared.
            Try
                cnn.Open()
            Catch ex As Exception
                mMyEx = ex
                Return False
            End Try
            Try
                Dim ds As New DataSet
                Dim da As DbDataAdapter = DbFactory.GetDataAdapter(mSelectQuery, cnn)
                da.Fill(ds, "MyColl")

                ' Clearing only after Fill succeeds means a failing query leaves the current items
                ' untouched. An exception from RiempiCampi or CaricaGruppi, however, leaves the
                ' collection partly reloaded.
                mTipi.Clear()

                For Each dr As DataRow In ds.Tables("MyColl").Rows
                    Dim mobj As New T1
                    RiempiCampi(mobj, dr)
                    Inserisci(mobj)
                Next

                ' Groups load only after every item is inserted, so an override can look up any
                ' item of the collection.
                CaricaGruppi(cnn)
            Catch ex As Exception
                mMyEx = ex
                Return False
            End Try

        End Using

        Return mOk

    End Function

    ''' <summary>
    ''' carica dal database
    ''' </summary>
    ''' <remarks>
    ''' la stringa <see cref="SelectQuery"/> deve restituire lo stesso numero
    ''' e la stessa tipologia di campi che la funzione overload <see cref="RiempiCampiReader"/>
    ''' si aspetta
    '''</remarks>
    Public Overridable Overloads Function CaricaDatiReader() As Boolean Implements IMyTableCollPlus(Of T1, T2).CaricaDatiReader
        Dim mOk As Boolean = True

        Using cnn As DbConnection = DbFactory.GetConnection(mConnStr)

            Try
                cnn.Open()
            Catch ex As Exception
                mMyEx = ex
                Return False
            End Try

            Try

                Dim rdr As DbDataReader
                rdr = DbFactory.GetCommand(mSelectQuery, cnn).ExecuteReader()

                ' As in CaricaDati, the collection is cleared only once the query has returned a
                ' reader. A failure while reading leaves it partly filled.
                mTipi.Clear()

                While rdr.Read()
                    Dim mobj As New T1
                    RiempiCampiReader(mobj, rdr)
                    Inserisci(mobj)
                End While

                ' The reader must be closed before CaricaGruppi runs, because Npgsql allows only
                ' one open reader per connection and group loading reuses this same connection.
                rdr.Close()

                CaricaGruppi(cnn)

            Catch ex As Exception
                mMyEx = ex
                Return False
            End Try

        End Using

        Return mOk

    End Function

    ''' <summary>
    ''' salva l'intero contenuto nella tabella del database
    ''' </summary>
    ''' <remarks>
    ''' tutto cio' che e' contenuto nella tabella del dataabase viene cancellato
    ''' come primo passo (sempre che la stringa <see cref="DeleteQuery"/> non sia null)
    ''' e successivamente vengono inseriti tutti gli elementi nella collezione
    ''' usando la stored procedure <see cref="StoredProcedure"/>
    ''' </remarks>
    Public Overridable Overloads Function SalvaDati() As Boolean Implements IMyTableCollPlus(Of T1, T2).SalvaDati
        Dim mOk As Boolean = True
        Using cnn As DbConnection = DbFactory.GetConnection(mConnStr)

            Try
                cnn.Open()
            Catch ex As Exception
                mMyEx = ex
                Return False
            End Try

            ' The delete, every procedure call and the group saves share this one transaction, so
            ' they are committed together or not at all.
            Dim tran As DbTransaction = cnn.BeginTransaction()

            Try

                Dim sq = DeleteQuery
                ' In Visual Basic, Nothing compares equal to "", so an unset DeleteQuery also
                ' skips the delete and rows are only added by the procedure.
                If sq <> "" Then
                    Dim cmd As DbCommand = DbFactory.GetCommand(sq, cnn)
                    cmd.Transaction = tran
                    cmd.ExecuteNonQuery()
                End If
                For Each c As T1 In mTipi.Values

                    Dim cmd = DbFactory.GetCommand(mStoredProcedure, cnn)

                    cmd.Transaction = tran
                    ' The command text is taken as the procedure name, and CompilaParametri must
                    ' add its parameters to match the procedure's signature.
                    cmd.CommandType = CommandType.StoredProcedure

                    CompilaParametri(c, cmd)

                    cmd.ExecuteNonQuery()

                    ' The transaction is passed on so that rows saved by overrides into other
                    ' tables commit or roll back with the main rows.
                    SalvaGruppi(c, tran, cnn)

                Next
                tran.Commit()

            Catch ex As Exception
                mMyEx = ex
                ' Rolling back also undoes the DeleteQuery, so a failure on any item leaves the
                ' table as it was before the call.
                tran.Rollback()
                Return False
            End Try

        End Using

        Return mOk

    End Function

#Region "saveGroups,loadGroups"
    ''' <summary>
    ''' questa funzione overload deve essere implementata per riempire
    ''' le proprieta' dell'oggetto custom a partire dal record corrente del reader
    ''' </summary>
    ''' <param name="p">oggetto custom da riempire</param>
    ''' <param name="myReader">reader posizionato sul record corrente</param>
    Public Overridable Overloads Sub RiempiCampiReader(p As T1, myReader As IDataReader) Implements IMyTableCollBase(Of T1, T2).RiempiCampiReader

    End Sub

    ''' <summary>
    ''' questa funzione overload deve essere implementata se le proprieta' dell'oggetto custom sono
    ''' tali da dover salvare informazioni in tabelle diverse (uno a molti)
    ''' </summary>
    ''' <param name="p">oggetto custom da salvare</param>
    ''' <param name="cnn">connessione gia' aperta</param>
    Protected Overridable Overloads Sub SalvaGruppi(p As T1, ByVal sqlTran As DbTransaction,
                                                    cnn As DbConnection) Implements IMyTableCollBase(Of T1, T2).SalvaGruppi

    End Sub

    ''' <summary>
    ''' questa funzione overload deve essere implementata se le proprieta' dell'oggetto custom sono
    ''' tali da dover caricare informazioni in tabelle diverse (uno a molti)
    ''' l'oggetto custom all'interno della collezione deve avere una proprieta' che identifichi
    ''' univocamente il gruppo a cui appartiene (ad esempio IdGruppo), che servira' per il caricamento
    ''' della proprieta' multipla (es. IdUtente)
    ''' </summary>
    Protected Overridable Overloads Sub CaricaGruppi(ByVal cnn As DbConnection) Implements IMyTableCollBase(Of T1, T2).CaricaGruppi

    End Sub
#End Region


#Region "task async"

    Public Overridable Overloads Async Function CaricaDatiAsync() As System.Threading.Tasks.Task(Of Boolean) Implements IMyTableCollPlusAsync(Of T1, T2).CaricaDatiAsync
        Dim mOk As Boolean = True

        Using cnn As DbConnection = DbFactory.GetConnection(mConnStr)

            Try
                Await cnn.OpenAsync()
            Catch ex As Exception
                mMyEx = ex
                Return False
            End Try
            Try
                Dim ds As New DataSet
                Dim da As DbDataAdapter

                da = DbFactory.GetDataAdapter(mSelectQuery, cnn)

                ' DbDataAdapter has no asynchronous Fill, so it runs on the thread pool to keep
                ' the caller free.
                Await Task.Run(Sub() da.Fill(ds, "MyColl"))

                mTipi.Clear()

                For Each dr As DataRow In ds.Tables("MyColl").Rows
                    Dim mobj As New T1
                    RiempiCampi(mobj, dr)
                    Inserisci(mobj)
                Next

                Await CaricaGruppiAsync(cnn)

            Catch ex As Exception
                mMyEx = ex
                Return False
            End Try

        End Using

        Return mOk

    End Function

    Public Overridable Overloads Async Function SalvaDatiAsync() As Task(Of Boolean) Implements IMyTableCollPlusAsync(Of T1, T2).SalvaDatiAsync

        Dim mOk As Boolean = True
        Using cnn As DbConnection = DbFactory.GetConnection(mConnStr)

            Try
                Await cnn.OpenAsync()
            Catch ex As Exception
                mMyEx = ex
                Return False
            End Try

            Dim tran As DbTransaction
            ' DbConnection in .NET Framework 4.5 has no asynchronous BeginTransaction, hence the
            ' thread pool call; Commit is handled the same way.
            tran = Await Task.Run(Function() cnn.BeginTransaction())

            Try

                Dim sq = DeleteQuery
                If sq <> "" Then
                    Dim cmd As DbCommand = DbFactory.GetCommand(sq, cnn)

                    cmd.Transaction = tran

                    Await cmd.ExecuteNonQueryAsync()
                End If
                For Each c As T1 In mTipi.Values

                    Dim cmd = DbFactory.GetCommand(mStoredProcedure, cnn)

                    cmd.Transaction = tran
                    cmd.CommandType = CommandType.StoredProcedure

                    CompilaParametri(c, cmd)

                    Await cmd.ExecuteNonQueryAsync()

                    SalvaGruppi(c, tran, cnn)

                Next
                Await Task.Run(Sub() tran.Commit())


            Catch ex As Exception
                mMyEx = ex
                tran.Rollback()
                Return False
            End Try

        End Using
        Return mOk

    End Function
    ''' <summary>
    ''' se sono necessari dati in altra tabella associata alla principale
    ''' </summary>
    Protected Overridable Async Function CaricaGruppiAsync(cnn As DbConnection) As Task Implements IMyTableCollBase(Of T1, T2).CaricaGruppiAsync

    End Function

#End Region

    ''' <summary>
    ''' Fills the object from one row of SelectQuery.
    ''' </summary>
    Protected MustOverride Sub RiempiCampi(p As T1, myRow As DataRow)

    ''' <summary>
    ''' Adds to the save command the parameters of the object's procedure.
    ''' </summary>
    Protected MustOverride Sub CompilaParametri(p As T1, Comm As DbCommand)

End Class

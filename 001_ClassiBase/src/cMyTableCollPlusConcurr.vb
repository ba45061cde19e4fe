' Keeps an in-memory keyed collection of T1 objects loaded by a query, and records edits as T3
' change entries in the queue mDBChanges, with removed objects kept in matching order in
' mDeletedObjects. The loaders CaricaDati, CaricaDatiReader and CaricaDatiAsync run SelectQuery,
' rebuild mTipi through RiempiCampi or RiempiCampiReader, and empty both queues. The editing
' methods change mTipi and append or rekey queue entries. A save replays copies of the queues in
' order inside one transaction, calling InsertSP, UpdateSP or DeleteSP with parameters from
' CompilaParametri or CompilaParametriDelete and running the group and custom hooks. The queues
' are cleared only after a commit.
Imports System.Data.Common
Imports GlobalFunctions.DB_CHANGE

''' <summary>
''' T1 is the stored object, read through its Key and Concurrency members. T2 is its key, compared
''' with CompareTo when queued changes are matched or rekeyed. T3 is one queued change, holding a
''' Key and a DB_CHANGE kind.
''' </summary>
<Serializable>
Public MustInherit Class cMyTableCollPlusConcurr(Of T1 As {New, IMyCollObjPlusConcurr(Of T2)}, T2 As IComparable, T3 As {New, IMyCollObjDBChange(Of T2)})
    Inherits cMyTableCollConcurr(Of T1, T2, T3)
    Implements IMyTableCollPlusConcurr(Of T1, T2, T3)

    ''' <summary>
    ''' Set by every method here that catches an exception, and read through MyEx and ExMessage. The
    ''' shown methods only assign it on failure, so it holds the exception from the most recent
    ''' failing call.
    ''' </summary>
    Protected mMyEx As Exception
    ''' <summary>
    ''' The loaders pass this text unchanged to GetDataAdapter or GetCommand, so it must be a
    ''' complete select statement whose columns RiempiCampi or RiempiCampiReader expect.
    ''' </summary>
    Private mSelectQuery As String = ""
    ''' <summary>
    ''' Each of the three procedure names is chosen per queued entry during a save. An entry whose
    ''' kind maps to an empty name is skipped entirely, with no command and no hooks.
    ''' </summary>
    Private mDeleteSP As String = ""
    Private mInsertSP As String = ""
    Private mUpdateSP As String = ""

    ''' <summary>
    ''' The live connection and transaction are marked NonSerialized, so serializing the collection
    ''' leaves them out. SalvaDatiAsync(ApriCnn, ChiudiCnn) stores its connection and transaction
    ''' here across calls.
    ''' </summary>
    <NonSerialized>
    Private _p_sqlCnn As DbConnection
    <NonSerialized>
    Private _p_sqlTran As DbTransaction

    ''' <summary>
    ''' Returns an empty string when no failure has been recorded, so callers can show it without a
    ''' null check.
    ''' </summary>
    ReadOnly Property ExMessage As String Implements IMyTableCollPlusConcurr(Of T1, T2, T3).ExMessage
        Get
            If mMyEx Is Nothing Then
                Return ""
            Else
                Return mMyEx.Message
            End If
        End Get
    End Property

    ReadOnly Property MyEx As Exception Implements IMyTableCollPlusConcurr(Of T1, T2, T3).MyEx
        Get
            Return mMyEx
        End Get
    End Property

    Public Property SelectQuery As String Implements IMyTableCollPlusConcurr(Of T1, T2, T3).SelectQuery
        Get
            Return mSelectQuery
        End Get
        Set(ByVal value As String)
            mSelectQuery = value
        End Set
    End Property

    ''' <summary>
    ''' The procedure runs once for each queued DC_DELETE entry, with parameters built by
    ''' CompilaParametriDelete from the object saved in mDeletedObjects.
    ''' </summary>
    Public Property DeleteSP As String Implements IMyTableCollPlusConcurr(Of T1, T2, T3).DeleteSP
        Get
            Return mDeleteSP
        End Get
        Set(ByVal value As String)
            mDeleteSP = value
        End Set
    End Property

    Public Property InsertSP As String Implements IMyTableCollPlusConcurr(Of T1, T2, T3).InsertSP
        Get
            Return mInsertSP
        End Get
        Set(ByVal value As String)
            mInsertSP = value
        End Set
    End Property

    Public Property UpdateSP As String Implements IMyTableCollPlusConcurr(Of T1, T2, T3).UpdateSP
        Get
            Return mUpdateSP
        End Get
        Set(ByVal value As String)
            mUpdateSP = value
        End Set
    End Property

    ''' <summary>
    ''' Opens its own connection, disposed by Using. A failure to open or to load returns False and
    ''' stores the exception in mMyEx. On success it returns True with mTipi rebuilt and both change
    ''' queues emptied.
    ''' </summary>
    Public Overridable Overloads Function CaricaDati() As Boolean Implements IMyTableCollBase(Of T1, T2).CaricaDati
        Dim result As Boolean
        result = True
        Using sqlCnn As DbConnection = GetConnection(mConnStr)
            Try
                sqlCnn.Open()
            Catch e As Exception
                mMyEx = e
                Return False
            End Try

            Try
                Dim ds As New DataSet
                Dim sqlDA As DbDataAdapter

                sqlDA = GetDataAdapter(mSelectQuery, sqlCnn)
                ' The whole result is buffered into the table "MyColl" before any existing data is
                ' touched.
                sqlDA.Fill(ds, "MyColl")
                ' The clearing comes after Fill, so a failing query leaves the previous contents
                ' and pending changes intact. An exception thrown later, inside RiempiCampi,
                ' leaves the collection partly filled.
                mTipi.Clear()
                mDBChanges.Clear()
                mDeletedObjects.Clear()
                For Each dr As DataRow In ds.Tables("MyColl").Rows
                    Dim o As New T1
                    RiempiCampi(o, dr)
                    ' Calls the single-argument Inserisci overload, not the InsDBCh overload
                    ' below.
                    Inserisci(o)
                Next
                ' Runs on the same open connection, after every row has been inserted, so an
                ' override can look up the loaded objects in mTipi.
                CaricaGruppi(sqlCnn)
            Catch e As Exception
                mMyEx = e
                Return False
            End Try
        End Using
        Return result
    End Function 'CaricaDati

    ''' <summary>
    ''' Does the same job as CaricaDati but streams the rows through a DbDataReader instead of
    ''' buffering a DataSet. Each row is passed to RiempiCampiReader, which does nothing unless a
    ''' subclass overrides it.
    ''' </summary>
    Public Overridable Overloads Function CaricaDatiReader() As Boolean Implements IMyTableCollBase(Of T1, T2).CaricaDatiReader
        Dim result As Boolean
        result = True
        Using sqlCnn As DbConnection = GetConnection(mConnStr)
            Try
                sqlCnn.Open()
            Catch e As Exception
                mMyEx = e
                Return False
            End Try

            Try
                Dim reader As DbDataReader
                reader = GetCommand(mSelectQuery, sqlCnn).ExecuteReader()
                mTipi.Clear()
                mDBChanges.Clear()
                mDeletedObjects.Clear()
                While reader.Read()
                    Dim s As New T1
                    RiempiCampiReader(s, reader)
                    Inserisci(s)
                End While
                ' The reader is closed before CaricaGruppi reuses the connection. In ADO.NET an
                ' open reader can keep the same connection from running other commands.
                reader.Close()
                CaricaGruppi(sqlCnn)
            Catch e As Exception
                mMyEx = e
                Return False
            End Try
        End Using
        Return result
    End Function 'CaricaDatiReader


    ''' <summary>
    ''' The default does nothing, so without an override CaricaDatiReader inserts one empty T1 for
    ''' each row.
    ''' </summary>
    Public Overridable Sub RiempiCampiReader(p As T1, myReader As IDataReader) Implements IMyTableCollBase(Of T1, T2).RiempiCampiReader

    End Sub

    ''' <summary>
    ''' Replays the pending changes in queue order inside one transaction on a new connection.
    ''' Either all statements commit and the queues are cleared, or the transaction is rolled back,
    ''' False is returned and the queues are kept.
    ''' </summary>
    Public Overridable Overloads Function SalvaDati() As Boolean Implements IMyTableCollBase(Of T1, T2).SalvaDati
        Dim sSp As String = ""
        Dim result As Boolean = True

        ' With nothing queued it returns True without opening a connection.
        If mDBChanges.Count = 0 Then
            Return True
        End If

        Using sqlCnn As DbConnection = GetConnection(mConnStr)
            Try
                sqlCnn.Open()
            Catch e As Exception
                mMyEx = e
                Return False
            End Try

            Dim sqlTran As DbTransaction

            sqlTran = sqlCnn.BeginTransaction()
            Try
                ' It iterates over copies, so the real queues stay untouched until the commit
                ' succeeds and a failed save can be retried.
                Dim qDBCAux As New Queue(Of T3)(mDBChanges)
                Dim qDelObjAux As New Queue(Of T1)(mDeletedObjects)
                While qDBCAux.Count > 0
                    Dim DBCh As T3 = qDBCAux.Dequeue()
                    sSp = ""
                    ' Only insert, update and delete entries get a procedure. A DC_COLUMN_RENAME
                    ' entry, or any other kind, leaves sSp empty and is skipped.
                    Select Case DBCh.DBChange
                        Case DB_CHANGE.DC_INSERT
                            sSp = mInsertSP
                        Case DB_CHANGE.DC_UPDATE
                            sSp = mUpdateSP
                        Case DB_CHANGE.DC_DELETE
                            sSp = mDeleteSP
                    End Select

                    If sSp <> "" Then
                        Dim sqlComm As DbCommand
                        sqlComm = GetCommand(sSp, sqlCnn)
                        sqlComm.CommandType = CommandType.StoredProcedure
                        sqlComm.Transaction = sqlTran

                        Const ParamName As String = "@RESULT"
                        Dim o As T1
                        Select Case DBCh.DBChange
                            Case DB_CHANGE.DC_INSERT, DB_CHANGE.DC_UPDATE
                                ' Insert and update entries are resolved by key in mTipi, so the
                                ' object must still be stored under the key held by the entry.
                                o = mTipi.Item(DBCh.Key)
                                CompilaParametri(o, sqlComm)
                            Case DB_CHANGE.DC_DELETE
                                ' Delete entries take objects from the copy of mDeletedObjects in
                                ' order. This relies on each queued DC_DELETE having been paired,
                                ' in the same order, with one enqueued object.
                                o = qDelObjAux.Dequeue
                                CompilaParametriDelete(o, sqlComm)
                        End Select
                        sqlComm.ExecuteNonQuery()
                        Select Case DBCh.DBChange
                            Case DB_CHANGE.DC_INSERT
                                ' The insert procedure must expose an @Concurrency parameter,
                                ' added by CompilaParametri, whose value after execution becomes
                                ' the object's new concurrency token.
                                o.Concurrency = sqlComm.Parameters("@Concurrency").Value
                                CustomPopolaOutput(o, sqlComm)
                                SalvaGruppi(o, sqlTran, sqlCnn)
                            Case DB_CHANGE.DC_UPDATE
                                ' The update procedure must report through @RESULT. A DBNull value
                                ' aborts the save with a generic exception.
                                If IsDBNull(sqlComm.Parameters(ParamName).Value) Then
                                    Throw New Exception("Invalid SP result")
                                Else
                                    ' A result of 1 raises DeletedRowInaccessibleException and a
                                    ' result of 2 raises DBConcurrencyException, each carrying the
                                    ' key text, and either one rolls back the whole save. A result
                                    ' of 0 refreshes Concurrency. For example, a result of 2 on
                                    ' key 15 throws DBConcurrencyException("15"). Any other value
                                    ' leaves Concurrency as it was.
                                    Select Case CType(sqlComm.Parameters(ParamName).Value, Integer)
                                        Case 1
                                            Throw (New DeletedRowInaccessibleException(DBCh.Key.ToString))
                                        Case 2
                                            Throw (New DBConcurrencyException(DBCh.Key.ToString))
                                        Case 0
                                            o.Concurrency = sqlComm.Parameters("@Concurrency").Value
                                    End Select
                                End If
                                SalvaGruppi(o, sqlTran, sqlCnn)
                            Case DB_CHANGE.DC_DELETE
                                EliminaGruppi(o, sqlTran, sqlCnn)
                        End Select
                        ' Runs after the group hooks for every entry that executed a procedure,
                        ' inside the same transaction.
                        CustomSalvaDati(DBCh.DBChange, o, sqlTran, sqlCnn)
                    End If
                End While
                sqlTran.Commit()
                AfterCommit()
                ' The queues are emptied only after Commit and AfterCommit have returned.
                mDBChanges.Clear()
                mDeletedObjects.Clear()
            Catch e As Exception
                mMyEx = e
                result = False
                sqlTran.Rollback()
            End Try
        End Using

        Return result
    End Function 'SalvaDati

    ''' <summary>
    ''' Called right after the transaction commits, before the change queues are cleared, by every
    ''' save here except SalvaDatiAsync(ApriCnn, ChiudiCnn). The default does nothing.
    ''' </summary>
    Public Overridable Sub AfterCommit()

    End Sub


    Public Overridable Function SalvaDatiSenzaConcurr() As Boolean
        Dim sSp As String = ""
        Dim result As Boolean = True

        If mDBChanges.Count = 0 Then
            Return True
        End If

        Using sqlCnn As DbConnection = GetConnection(mConnStr)
            Try
                sqlCnn.Open()
            Catch e As Exception
                mMyEx = e
                Return False
            End Try

            Dim sqlTran As DbTransaction

            sqlTran = sqlCnn.BeginTransaction()
            Try
                Dim qDBCAux As New Queue(Of T3)(mDBChanges)
                Dim qDelObjAux As New Queue(Of T1)(mDeletedObjects)

                While qDBCAux.Count > 0
                    Dim DBCh As T3 = qDBCAux.Dequeue()
                    sSp = ""
                    Select Case DBCh.DBChange
                        Case DB_CHANGE.DC_INSERT
                            sSp = mInsertSP
                        Case DB_CHANGE.DC_UPDATE
                            sSp = mUpdateSP
                        Case DB_CHANGE.DC_DELETE
                            sSp = mDeleteSP
                    End Select

                    If sSp <> "" Then
                        Dim sqlComm As DbCommand
                        sqlComm = GetCommand(sSp, sqlCnn)
                        sqlComm.CommandType = CommandType.StoredProcedure
                        sqlComm.Transaction = sqlTran

                        Dim o As T1
                        Select Case DBCh.DBChange
                            Case DB_CHANGE.DC_INSERT, DB_CHANGE.DC_UPDATE
                                o = mTipi.Item(DBCh.Key)
                                CompilaParametri(o, sqlComm)
                            Case DB_CHANGE.DC_DELETE
                                o = qDelObjAux.Dequeue
                                CompilaParametriDelete(o, sqlComm)
                        End Select
                        sqlComm.ExecuteNonQuery()
                        Select Case DBCh.DBChange
                            ' Insert and update are handled the same way here. Only the group
                            ' hooks run after each statement.
                            Case DB_CHANGE.DC_INSERT, DB_CHANGE.DC_UPDATE
                                SalvaGruppi(o, sqlTran, sqlCnn)
                            Case DB_CHANGE.DC_DELETE
                                EliminaGruppi(o, sqlTran, sqlCnn)
                        End Select
                    End If
                End While
                sqlTran.Commit()
                AfterCommit()
                mDBChanges.Clear()
                mDeletedObjects.Clear()
            Catch e As Exception
                mMyEx = e
                result = False
                sqlTran.Rollback()
            End Try
        End Using
        Return result
    End Function

    ''' <summary>
    ''' An Async method cannot take ByRef parameters, so this property and p_sqlTran carry the
    ''' connection and transaction that SalvaDatiAsync(ApriCnn, ChiudiCnn) opens or reuses between
    ''' calls.
    ''' </summary>
    Public Property p_sqlCnn As DbConnection
        Get
            Return _p_sqlCnn
        End Get
        Set(value As DbConnection)
            _p_sqlCnn = value
        End Set
    End Property

    Public Property p_sqlTran As DbTransaction
        Get
            Return _p_sqlTran
        End Get
        Set(value As DbTransaction)
            _p_sqlTran = value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever the base insert returns. A DC_INSERT entry is queued only when that value
    ''' is 0 and InsDBCh is True.
    ''' </summary>
    Public Overloads Function Inserisci(p1 As T1, InsDBCh As Boolean) As Integer Implements IMyTableCollPlusConcurr(Of T1, T2, T3).Inserisci
        Dim Rit As Integer
        Rit = MyBase.Inserisci(p1)
        If Rit = 0 And InsDBCh Then
            'INSERISCI NELL'ELENCO DELLE MODIFICHE PER IL DB
            Dim DBCh As New T3
            DBCh.Key = p1.Key
            DBCh.DBChange = DB_CHANGE.DC_INSERT
            mDBChanges.Enqueue(DBCh)
        End If
        Return Rit
    End Function 'Inserisci

    ''' <summary>
    ''' Does nothing when the key is missing. With InsDBCh True it drops earlier non-delete entries
    ''' for the key, then queues a DC_DELETE and the removed object. For example, the queue [INSERT
    ''' 4, UPDATE 2, UPDATE 4] with Remove(4, True) becomes [UPDATE 2, DELETE 4].
    ''' </summary>
    Public Overridable Overloads Sub Remove(Key As T2, InsDBCh As Boolean) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).Remove
        If mTipi.ContainsKey(Key) Then
            Dim p1 As T1 = mTipi.Item(Key)
            mTipi.Remove(Key)

            If InsDBCh Then

                'INSERISCI NELL'ELENCO DELLE MODIFICHE PER IL DB
                Dim DBCh As New T3
                DBCh.Key = Key
                DBCh.DBChange = DB_CHANGE.DC_DELETE


                'RIMUOVI TUTTE LE EVENTUALI ISTRUZIONI PRECEDENTI SE ERA UNA INSERT O UN UPDATE
                If mDBChanges.Count > 0 Then
                    Dim qAux As New Queue(Of T3)
                    While mDBChanges.Count > 0
                        Dim queuedDBCh As T3 = mDBChanges.Dequeue()
                        Dim ok As Boolean = True
                        ' Queued deletes for the same key are kept, so their objects in
                        ' mDeletedObjects stay paired with them in order.
                        If queuedDBCh.Key.CompareTo(Key) = 0 And queuedDBCh.DBChange <> DB_CHANGE.DC_DELETE Then
                            'NON INSERIRLA NUOVAMENTE NELL'ELENCO: E' UNA ISTRUZIONE CHE RIGUARDA QUESTO OGGETTO E CHE DEVE ESSERE ESEGUITA .. RIMUOVILA
                            ok = False
                        End If
                        If ok Then
                            qAux.Enqueue(queuedDBCh)
                        End If
                    End While
                    ' The filtered copy replaces the queue, keeping the order of the surviving
                    ' entries.
                    mDBChanges = qAux
                End If

                mDBChanges.Enqueue(DBCh)
                ' The object is enqueued right after its DC_DELETE, so the two queues stay aligned
                ' for the saves, which pair them by order.
                mDeletedObjects.Enqueue(p1)

            End If
        End If
    End Sub 'Remove

    ''' <summary>
    ''' Stores p1 under its own key. With InsDBCh True it also queues a DC_UPDATE, so each call adds
    ''' one more update procedure run at save time.
    ''' </summary>
    Public Overridable Overloads Sub Modifica(p1 As T1, InsDBCh As Boolean) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).Modifica
        mTipi.Item(p1.Key) = p1
        If InsDBCh Then
            Dim DBCh As New T3
            DBCh.Key = p1.Key
            DBCh.DBChange = DB_CHANGE.DC_UPDATE
            mDBChanges.Enqueue(DBCh)
        End If
    End Sub

    ''' <summary>
    ''' Moves the object from oldKey to its current key. If the new key is already present, the
    ''' stored object is kept and p1 is not added.
    ''' </summary>
    Public Overridable Sub ModificaKey(p1 As T1, oldKey As T2, InsDBCh As Boolean) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).ModificaKey
        If mTipi.ContainsKey(oldKey) Then
            mTipi.Remove(oldKey)
        End If
        If Not mTipi.ContainsKey(p1.Key) Then
            mTipi.Add(p1.Key, p1)
        End If

        ' Rekeys the queued entries, so earlier inserts and updates find the object under its new
        ' key at save time. For example, moving 7 to 9 turns UPDATE 7 into UPDATE 9, and InsDBCh
        ' then appends another UPDATE 9.
        For Each dbc As T3 In mDBChanges
            If dbc.Key.CompareTo(oldKey) = 0 Then
                dbc.Key = p1.Key
            End If
        Next

        If InsDBCh Then
            Dim DBCh As New T3
            DBCh.Key = p1.Key
            DBCh.DBChange = DB_CHANGE.DC_UPDATE
            mDBChanges.Enqueue(DBCh)
        End If
    End Sub

    ''' <summary>
    ''' Always queues a DC_COLUMN_RENAME, with no InsDBCh switch. None of the save methods here map
    ''' that kind to a procedure, so they skip it.
    ''' </summary>
    Public Sub RenameColumn(p1 As T1) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).RenameColumn
        Dim DBCh As New T3
        DBCh.Key = p1.Key
        DBCh.DBChange = DB_CHANGE.DC_COLUMN_RENAME
        mDBChanges.Enqueue(DBCh)
    End Sub

    ''' <summary>
    ''' Re-stores two objects whose keys have been exchanged, then swaps the keys of their queued
    ''' entries.
    ''' </summary>
    Public Sub Scambia(p1 As T1, p2 As T1, InsDBCh As Boolean) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).Scambia
        mTipi.Remove(p1.Key)
        mTipi.Remove(p2.Key)

        MyBase.Inserisci(p1)
        MyBase.Inserisci(p2)

        ' ElseIf changes each entry at most once. With p1.Key = 3 and p2.Key = 5, entries keyed 5
        ' become 3 and entries keyed 3 become 5, without being switched back.
        For Each dbc As T3 In mDBChanges
            If dbc.Key.CompareTo(p2.Key) = 0 Then
                dbc.Key = p1.Key
            ElseIf dbc.Key.CompareTo(p1.Key) = 0 Then
                dbc.Key = p2.Key
            End If
        Next

        If InsDBCh Then
            Dim DBCh As New T3
            DBCh.Key = p1.Key
            DBCh.DBChange = DB_CHANGE.DC_UPDATE
            mDBChanges.Enqueue(DBCh)

            DBCh = New T3
            DBCh.Key = p2.Key
            DBCh.DBChange = DB_CHANGE.DC_UPDATE
            mDBChanges.Enqueue(DBCh)
        End If
    End Sub

    ''' <summary>
    ''' Re-stores one object under its current key after removing OldKey, and rekeys its queued
    ''' entries the way ModificaKey does. Here the object is added through the base Inserisci.
    ''' </summary>
    Public Sub Scala(p1 As T1, OldKey As T2, InsDBCh As Boolean) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).Scala
        mTipi.Remove(OldKey)
        MyBase.Inserisci(p1)

        For Each dbc As T3 In mDBChanges
            If dbc.Key.CompareTo(OldKey) = 0 Then
                dbc.Key = p1.Key
            End If
        Next

        If InsDBCh Then
            Dim DBCh As New T3
            DBCh.Key = p1.Key
            DBCh.DBChange = DB_CHANGE.DC_UPDATE
            mDBChanges.Enqueue(DBCh)
        End If
    End Sub

    ''' <summary>
    ''' This save hook runs inside the transaction after each successful insert or update. The
    ''' default does nothing.
    ''' </summary>
    Protected Overridable Shadows Sub SalvaGruppi(p As T1, sqlTran As DbTransaction, cnn As DbConnection) Implements IMyTableCollBase(Of T1, T2).SalvaGruppi

    End Sub
    ''' <summary>
    ''' This save hook runs inside the transaction after each executed delete, with the object taken
    ''' from mDeletedObjects. The default does nothing.
    ''' </summary>
    Protected Overridable Shadows Sub EliminaGruppi(p As T1, sqlTran As DbTransaction, cnn As DbConnection) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).EliminaGruppi

    End Sub
    ''' <summary>
    ''' Receives the change kind, so one override can branch on insert, update or delete. The
    ''' default does nothing.
    ''' </summary>
    Protected Overridable Sub CustomSalvaDati(pDbChange As DB_CHANGE, pCollObj As T1, sqlTran As DbTransaction, cnn As DbConnection) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).CustomSalvaDati

    End Sub
    ''' <summary>
    ''' Called by the synchronous loaders after all rows have been inserted. The default does
    ''' nothing.
    ''' </summary>
    Protected Overridable Shadows Sub CaricaGruppi(cnn As DbConnection) Implements IMyTableCollBase(Of T1, T2).CaricaGruppi

    End Sub
    ''' <summary>
    ''' Called after an insert, once Concurrency has been set, so an override can read further
    ''' output parameters, such as generated identity values, into the object.
    ''' </summary>
    Protected Overridable Overloads Sub CustomPopolaOutput(p As T1, comm As DbCommand) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).CustomPopolaOutput

    End Sub

    'ASYNC
    Public Overridable Overloads Async Function CaricaDatiAsync() As Task(Of Boolean) Implements IMyTableCollBase(Of T1, T2).CaricaDatiAsync
        ' Follows the same order and failure rules as CaricaDati, but awaits the open, the fill
        ' and the group load.
        Dim result As Boolean
        result = True
        Using sqlCnn As DbConnection = GetConnection(mConnStr)
            Try
                Await sqlCnn.OpenAsync()
            Catch e As Exception
                mMyEx = e
                Return False
            End Try

            Try
                Dim ds As New DataSet
                Dim sqlDA As DbDataAdapter

                sqlDA = GetDataAdapter(mSelectQuery, sqlCnn)
                ' DbDataAdapter.Fill has no asynchronous form, so it runs on a thread-pool thread
                ' to keep the caller from blocking.
                Await Task.Run(Sub() sqlDA.Fill(ds, "MyColl"))
                mTipi.Clear()
                mDBChanges.Clear()
                mDeletedObjects.Clear()
                For Each dr As DataRow In ds.Tables("MyColl").Rows
                    Dim o As New T1
                    RiempiCampi(o, dr)
                    Inserisci(o)
                Next
                ' Uses the async group hook, not CaricaGruppi, so only CaricaGruppiAsync overrides
                ' apply to this loader.
                Await CaricaGruppiAsync(sqlCnn)
            Catch e As Exception
                mMyEx = e
                Return False
            End Try
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Follows the same steps and outcomes as SalvaDati, with the open, each procedure call and the
    ''' commit awaited.
    ''' </summary>
    Public Overridable Overloads Async Function SalvaDatiAsync() As Task(Of Boolean) Implements IMyTableCollBase(Of T1, T2).SalvaDatiAsync
        Dim sSp As String = ""
        Dim result As Boolean = True

        If mDBChanges.Count = 0 Then
            Return True
        End If

        Using sqlCnn As DbConnection = GetConnection(mConnStr)
            Try
                Await sqlCnn.OpenAsync()
            Catch e As Exception
                mMyEx = e
                Return False
            End Try

            Dim sqlTran As DbTransaction

            ' Runs the synchronous BeginTransaction on a thread-pool thread so the awaiting caller
            ' is not blocked.
            sqlTran = Await Task.Run(Function() sqlCnn.BeginTransaction)
            Try
                Dim qDBCAux As New Queue(Of T3)(mDBChanges)
                Dim qDelObjAux As New Queue(Of T1)(mDeletedObjects)
                While qDBCAux.Count > 0
                    Dim DBCh As T3 = qDBCAux.Dequeue()
                    sSp = ""
                    Select Case DBCh.DBChange
                        Case DB_CHANGE.DC_INSERT
                            sSp = mInsertSP
                        Case DB_CHANGE.DC_UPDATE
                            sSp = mUpdateSP
                        Case DB_CHANGE.DC_DELETE
                            sSp = mDeleteSP
                    End Select

                    If sSp <> "" Then
                        Dim sqlComm As DbCommand
                        sqlComm = GetCommand(sSp, sqlCnn)
                        sqlComm.CommandType = CommandType.StoredProcedure
                        sqlComm.Transaction = sqlTran

                        Const ParamName As String = "@RESULT"
                        Dim o As T1
                        Select Case DBCh.DBChange
                            Case DB_CHANGE.DC_INSERT, DB_CHANGE.DC_UPDATE
                                o = mTipi.Item(DBCh.Key)
                                CompilaParametri(o, sqlComm)
                            Case DB_CHANGE.DC_DELETE
                                o = qDelObjAux.Dequeue
                                CompilaParametriDelete(o, sqlComm)
                        End Select
                        ' The output parameters are read only after this await completes, once
                        ' their values have been filled in.
                        Await sqlComm.ExecuteNonQueryAsync()
                        Select Case DBCh.DBChange
                            Case DB_CHANGE.DC_INSERT
                                o.Concurrency = sqlComm.Parameters("@Concurrency").Value
                                CustomPopolaOutput(o, sqlComm)
                                SalvaGruppi(o, sqlTran, sqlCnn)
                            Case DB_CHANGE.DC_UPDATE
                                If IsDBNull(sqlComm.Parameters(ParamName).Value) Then
                                    Throw New Exception("Invalid SP result")
                                Else
                                    Select Case CType(sqlComm.Parameters(ParamName).Value, Integer)
                                        Case 1
                                            Throw (New DeletedRowInaccessibleException(DBCh.Key.ToString))
                                        Case 2
                                            Throw (New DBConcurrencyException(DBCh.Key.ToString))
                                        Case 0
                                            o.Concurrency = sqlComm.Parameters("@Concurrency").Value
                                    End Select
                                End If
                                SalvaGruppi(o, sqlTran, sqlCnn)
                            Case DB_CHANGE.DC_DELETE
                                EliminaGruppi(o, sqlTran, sqlCnn)
                        End Select
                        CustomSalvaDati(DBCh.DBChange, o, sqlTran, sqlCnn)
                    End If
                End While
                ' Commit is run on a thread-pool thread. AfterCommit and the clearing of the
                ' queues follow only after it finishes.
                Await Task.Run(Sub() sqlTran.Commit())

                AfterCommit()

                mDBChanges.Clear()
                mDeletedObjects.Clear()
            Catch e As Exception
                mMyEx = e
                result = False
                sqlTran.Rollback()
            End Try
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Lets several collections share one transaction. ApriCnn True opens a new connection and
    ''' transaction and hands them back through the ByRef parameters. ChiudiCnn True commits, clears
    ''' the queues and disposes the connection. For example, call A with (True, False), then B with
    ''' (False, True) on the same variables: B's commit covers A's statements too.
    ''' </summary>
    Public Overridable Overloads Function SalvaDati(ByRef sqlCnn As DbConnection,
                                                    ByRef sqlTran As DbTransaction,
                                                    ApriCnn As Boolean,
                                                    ChiudiCnn As Boolean) As Boolean Implements IMyTableCollPlusConcurr(Of T1, T2, T3).SalvaDati
        Dim sSp As String = ""
        Dim result As Boolean = True

        ' With ApriCnn False the caller must pass an open connection and a live transaction.
        ' Unlike the other saves, this overload does not return early on an empty queue.
        If ApriCnn Then
            sqlCnn = GetConnection(mConnStr)
            Try
                sqlCnn.Open()
            Catch e As Exception
                mMyEx = e
                Return False
            End Try
            sqlTran = sqlCnn.BeginTransaction()
        End If
        Try
            Dim qDBCAux As New Queue(Of T3)(mDBChanges)
            Dim qDelObjAux As New Queue(Of T1)(mDeletedObjects)
            While qDBCAux.Count > 0
                Dim DBCh As T3 = qDBCAux.Dequeue()
                sSp = ""
                Select Case DBCh.DBChange
                    Case DB_CHANGE.DC_INSERT
                        sSp = mInsertSP
                    Case DB_CHANGE.DC_UPDATE
                        sSp = mUpdateSP
                    Case DB_CHANGE.DC_DELETE
                        sSp = mDeleteSP
                End Select

                If sSp <> "" Then
                    Dim sqlComm As DbCommand
                    sqlComm = GetCommand(sSp, sqlCnn)
                    sqlComm.CommandType = CommandType.StoredProcedure
                    sqlComm.Transaction = sqlTran

                    Const ParamName As String = "@RESULT"
                    Dim o As T1
                    Select Case DBCh.DBChange
                        Case DB_CHANGE.DC_INSERT, DB_CHANGE.DC_UPDATE
                            o = mTipi.Item(DBCh.Key)
                            CompilaParametri(o, sqlComm)
                        Case DB_CHANGE.DC_DELETE
                            o = qDelObjAux.Dequeue
                            CompilaParametriDelete(o, sqlComm)
                    End Select
                    sqlComm.ExecuteNonQuery()
                    Select Case DBCh.DBChange
                        Case DB_CHANGE.DC_INSERT
                            o.Concurrency = sqlComm.Parameters("@Concurrency").Value
                            CustomPopolaOutput(o, sqlComm)
                            SalvaGruppi(o, sqlTran, sqlCnn)
                        Case DB_CHANGE.DC_UPDATE
                            If IsDBNull(sqlComm.Parameters(ParamName).Value) Then
                                Throw New Exception("Invalid SP result")
                            Else
                                Select Case CType(sqlComm.Parameters(ParamName).Value, Integer)
                                    Case 1
                                        Throw (New DeletedRowInaccessibleException(DBCh.Key.ToString))
                                    Case 2
                                        Throw (New DBConcurrencyException(DBCh.Key.ToString))
                                    Case 0
                                        o.Concurrency = sqlComm.Parameters("@Concurrency").Value
                                End Select
                            End If
                            SalvaGruppi(o, sqlTran, sqlCnn)
                        Case DB_CHANGE.DC_DELETE
                            EliminaGruppi(o, sqlTran, sqlCnn)
                    End Select
                    CustomSalvaDati(DBCh.DBChange, o, sqlTran, sqlCnn)
                End If
            End While
            ' With ChiudiCnn False nothing is committed or cleared, leaving the transaction open
            ' for later calls.
            If ChiudiCnn Then
                sqlTran.Commit()
                Try
                    ' A failure in AfterCommit happens after the data is already committed, so it
                    ' is only reported through mMyEx and a False result, and the queues are still
                    ' cleared.
                    AfterCommit()
                Catch ex As Exception
                    mMyEx = New Exception("AfterCommit " & ex.Message, ex)
                    result = False
                End Try

                mDBChanges.Clear()
                mDeletedObjects.Clear()
            End If
        Catch e As Exception
            mMyEx = e
            result = False
            ' Rollback and dispose happen only when this call owns the closing. Otherwise the
            ' caller must roll back the shared transaction. Errors from Rollback are ignored, so
            ' the connection is still disposed.
            If ChiudiCnn Then
                Try
                    sqlTran.Rollback()
                Catch ex As Exception

                End Try

                sqlCnn.Dispose()
            End If
            Return result
        End Try
        If ChiudiCnn Then
            sqlCnn.Dispose()
        End If
        Return result
    End Function 'SalvaDati

    ''' <summary>
    ''' Works like the ByRef SalvaDati, but keeps the connection and transaction in p_sqlCnn and
    ''' p_sqlTran. A later call with ApriCnn False reuses whatever those properties hold.
    ''' </summary>
    Public Overridable Overloads Async Function SalvaDatiAsync(ApriCnn As Boolean, ChiudiCnn As Boolean) As Task(Of Boolean) Implements IMyTableCollPlusConcurr(Of T1, T2, T3).SalvaDatiAsync
        Dim sSp As String = ""
        Dim result As Boolean = True

        If ApriCnn Then
            ' Overwrites any connection already stored in p_sqlCnn.
            p_sqlCnn = GetConnection(mConnStr)
            Try
                Await p_sqlCnn.OpenAsync()
            Catch e As Exception
                mMyEx = e
                Return False
            End Try
            p_sqlTran = Await Task.Run(Function() p_sqlCnn.BeginTransaction)
        End If
        Try
            Dim qDBCAux As New Queue(Of T3)(mDBChanges)
            Dim qDelObjAux As New Queue(Of T1)(mDeletedObjects)

            While qDBCAux.Count > 0
                Dim DBCh As T3 = qDBCAux.Dequeue()
                sSp = ""
                Select Case DBCh.DBChange
                    Case DB_CHANGE.DC_INSERT
                        sSp = mInsertSP
                    Case DB_CHANGE.DC_UPDATE
                        sSp = mUpdateSP
                    Case DB_CHANGE.DC_DELETE
                        sSp = mDeleteSP
                End Select

                If sSp <> "" Then
                    Dim sqlComm As DbCommand
                    sqlComm = GetCommand(sSp, p_sqlCnn)
                    sqlComm.CommandType = CommandType.StoredProcedure
                    sqlComm.Transaction = p_sqlTran

                    Const ParamName As String = "@RESULT"
                    Dim o As T1
                    Select Case DBCh.DBChange
                        Case DB_CHANGE.DC_INSERT, DB_CHANGE.DC_UPDATE
                            o = mTipi.Item(DBCh.Key)
                            CompilaParametri(o, sqlComm)
                        Case DB_CHANGE.DC_DELETE
                            o = qDelObjAux.Dequeue
                            CompilaParametriDelete(o, sqlComm)
                    End Select
                    Await sqlComm.ExecuteNonQueryAsync()
                    Select Case DBCh.DBChange
                        Case DB_CHANGE.DC_INSERT
                            o.Concurrency = sqlComm.Parameters("@Concurrency").Value
                            CustomPopolaOutput(o, sqlComm)
                            SalvaGruppi(o, p_sqlTran, p_sqlCnn)
                        Case DB_CHANGE.DC_UPDATE
                            If IsDBNull(sqlComm.Parameters(ParamName).Value) Then
                                Throw New Exception("Invalid SP result")
                            Else
                                Select Case CType(sqlComm.Parameters(ParamName).Value, Integer)
                                    Case 1
                                        Throw (New DeletedRowInaccessibleException(DBCh.Key.ToString))
                                    Case 2
                                        Throw (New DBConcurrencyException(DBCh.Key.ToString))
                                    Case 0
                                        o.Concurrency = sqlComm.Parameters("@Concurrency").Value
                                End Select
                            End If
                            SalvaGruppi(o, p_sqlTran, p_sqlCnn)
                        Case DB_CHANGE.DC_DELETE
                            EliminaGruppi(o, p_sqlTran, p_sqlCnn)
                    End Select
                    CustomSalvaDati(DBCh.DBChange, o, p_sqlTran, p_sqlCnn)
                End If
            End While
            ' The commit and the clearing of the queues happen only when ChiudiCnn is True.
            If ChiudiCnn Then
                Await Task.Run(Sub() p_sqlTran.Commit())

                mDBChanges.Clear()
                mDeletedObjects.Clear()
            End If
        Catch e As Exception

            mMyEx = e
            result = False
            ' With ChiudiCnn False the transaction in p_sqlTran stays open and is not rolled back,
            ' so the caller must handle it.
            If ChiudiCnn Then
                p_sqlTran.Rollback()
                p_sqlCnn.Dispose()
            End If
            Return result
        End Try
        If ChiudiCnn Then
            p_sqlCnn.Dispose()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Awaited by CaricaDatiAsync after the rows are inserted. The default body completes at once.
    ''' </summary>
    Protected Overridable Async Function CaricaGruppiAsync(cnn As DbConnection) As Task Implements IMyTableCollBase(Of T1, T2).CaricaGruppiAsync

    End Function

    ''' <summary>
    ''' Fills the object from one row of SelectQuery.
    ''' </summary>
    Protected MustOverride Sub RiempiCampi(p As T1, myRow As DataRow)

    ''' <summary>
    ''' Adds to the save command the parameters of the object's procedure.
    ''' </summary>
    Protected MustOverride Sub CompilaParametri(p As T1, Comm As DbCommand)

    ''' <summary>
    ''' Adds to the DeleteSP command the parameters that name the deleted object.
    ''' </summary>
    Protected MustOverride Sub CompilaParametriDelete(p As T1, Comm As DbCommand)

End Class

' Generic base for data access in which each operation opens its own connection from DbFactory
' with the stored connection string, runs one command and disposes the connection. Subclasses
' supply SQL text through the query properties, bind parameters in the matching CompilaParametri
' hook and copy each DataRow into a new T in RiempiCampi. Failures while opening or executing are
' caught, stored in MyEx and reported as False rather than thrown.
Imports System.Data.Common

''' <summary>
''' The New constraint on T is what lets GetList create one fresh item per result row.
''' </summary>
<Serializable()> _
Public MustInherit Class cMyWebColl(Of T As New)
    Implements IMyWebColl(Of T)

    ''' <summary>
    ''' Read by DbFactory.GetConnection at the start of every operation, so a change affects only
    ''' later calls.
    ''' </summary>
    Protected mConnectionString As String = ""
    ''' <summary>
    ''' Starts as a blank Exception so MyEx is not Nothing before any failure; it is overwritten on
    ''' each failure but not cleared on success, so it may describe an earlier call.
    ''' </summary>
    Protected mMyEx As New Exception
    ''' <summary>
    ''' SQL text for GetList; its parameters are added by CompilaParametriSelect.
    ''' </summary>
    Protected mSelectQuery As String = ""
    ''' <summary>
    ''' Command text for Delete, Insert and Update respectively, each bound by its matching
    ''' CompilaParametri hook.
    ''' </summary>
    Protected mDeleteQuery As String = ""
    Protected mInsertQuery As String = ""
    Protected mUpdateQuery As String = ""

    ''' <summary>
    ''' Each hook receives a command already created on the open connection with the matching query
    ''' text, and must add the parameters that text expects.
    ''' </summary>
    Public MustOverride Sub CompilaParametriDelete(p As T, ByVal Comm As DbCommand) Implements IMyWebColl(Of T).CompilaParametriDelete
    Public MustOverride Sub CompilaParametriInsert(p As T, ByVal Comm As DbCommand) Implements IMyWebColl(Of T).CompilaParametriInsert
    Public MustOverride Sub CompilaParametriSelect(ByVal Comm As DbCommand) Implements IMyWebColl(Of T).CompilaParametriSelect
    Public MustOverride Sub CompilaParametriUpdate(p As T, ByVal Comm As DbCommand) Implements IMyWebColl(Of T).CompilaParametriUpdate
    Public MustOverride Sub RiempiCampi(p As T, ByVal myRow As DataRow) Implements IMyWebColl(Of T).RiempiCampi

    Public Property ConnectionString As String
        Get
            Return mConnectionString
        End Get
        Set(value As String)
            mConnectionString = value
        End Set
    End Property

    Public Property DeleteQuery As String
        Get
            Return mDeleteQuery
        End Get
        Set(value As String)
            mDeleteQuery = value
        End Set
    End Property

    Public Property InsertQuery As String
        Get
            Return mInsertQuery
        End Get
        Set(value As String)
            mInsertQuery = value
        End Set
    End Property

    Public Property SelectQuery As String
        Get
            Return mSelectQuery
        End Get
        Set(value As String)
            mSelectQuery = value
        End Set
    End Property

    Public Property UpdateQuery As String
        Get
            Return mUpdateQuery
        End Get
        Set(value As String)
            mUpdateQuery = value
        End Set
    End Property

    Public ReadOnly Property MyEx As Exception
        Get
            Return mMyEx
        End Get
    End Property

    ''' <summary>
    ''' Binds p through CompilaParametriDelete and runs mDeleteQuery, ignoring the affected-row
    ''' count, so deleting a row that does not exist still returns True.
    ''' </summary>
    Public Function Delete(p As T) As Boolean Implements IMyWebColl(Of T).Delete
        Delete = True
        Dim Comm As DbCommand
        Using cnn As DbConnection = DbFactory.GetConnection(mConnectionString)
            Try
                ' A failed open sets MyEx and returns False; leaving through Exit Function inside
                ' Using still disposes the connection.
                cnn.Open()
            Catch Ex As Exception
                mMyEx = Ex
                Delete = False
                Exit Function
            End Try
            Try
                ' A Nothing item is skipped, so the call returns True without touching the
                ' database; Insert and Update do the same.
                If p IsNot Nothing Then
                    Comm = DbFactory.GetCommand(mDeleteQuery, cnn)
                    CompilaParametriDelete(p, Comm)
                    Comm.ExecuteNonQuery()
                End If
            Catch ex As Exception
                mMyEx = ex
                Delete = False
            End Try
        End Using
    End Function

    'da sovrascrivere solo se si vuole introdurre un criterio in fase di caricamento della tabella
    Public Overridable Function GetList(ByRef MyList As List(Of T)) As Boolean Implements IMyWebColl(Of T).GetList
        ' Fills a DataSet through a data adapter, then rebuilds MyList with one new T per row; an
        ' empty result returns True with MyList emptied.
        GetList = True
        Using cnn As DbConnection = DbFactory.GetConnection(mConnectionString)
            Try
                cnn.Open()
            Catch Ex As Exception
                mMyEx = Ex
                GetList = False
                Exit Function
            End Try
            Try
                Dim objDs As New DataSet
                Dim MyQuery As String = mSelectQuery
                Dim myDataAdapter As DbDataAdapter = DbFactory.GetDataAdapter()
                myDataAdapter.SelectCommand = DbFactory.GetCommand(MyQuery, cnn)
                CompilaParametriSelect(myDataAdapter.SelectCommand)
                ' Fill runs before MyList is cleared, so a failing query leaves the caller's list
                ' unchanged, whereas a failure inside RiempiCampi leaves only the rows added so
                ' far.
                myDataAdapter.Fill(objDs, "MyColl")
                MyList.Clear()
                ' The table name MyColl given to Fill above is the name used to find the rows
                ' here.
                For Each dsRow As DataRow In objDs.Tables("MyColl").Rows
                    Dim myObj As New T()
                    RiempiCampi(myObj, dsRow)
                    MyList.Add(myObj)
                Next
            Catch ex As Exception
                mMyEx = ex
                GetList = False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Same flow as Delete, using mInsertQuery and CompilaParametriInsert; only ExecuteNonQuery
    ''' runs, so no generated key or output value is read back into p.
    ''' </summary>
    Public Function Insert(p As T) As Boolean Implements IMyWebColl(Of T).Insert
        Insert = True
        Dim Comm As DbCommand
        Using cnn As DbConnection = DbFactory.GetConnection(mConnectionString)
            Try
                cnn.Open()
            Catch Ex As Exception
                mMyEx = Ex
                Insert = False
                Exit Function
            End Try
            Try
                If p IsNot Nothing Then
                    Comm = DbFactory.GetCommand(mInsertQuery, cnn)
                    CompilaParametriInsert(p, Comm)
                    Comm.ExecuteNonQuery()
                End If
            Catch ex As Exception
                mMyEx = ex
                Insert = False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Same flow as Delete, using mUpdateQuery and CompilaParametriUpdate; when no row matches, the
    ''' zero row count is ignored and the call still returns True.
    ''' </summary>
    Public Function Update(p As T) As Boolean Implements IMyWebColl(Of T).Update
        Update = True
        Dim Comm As DbCommand
        Using cnn As DbConnection = DbFactory.GetConnection(mConnectionString)
            Try
                cnn.Open()
            Catch Ex As Exception
                mMyEx = Ex
                Update = False
                Exit Function
            End Try
            Try
                If p IsNot Nothing Then
                    Comm = DbFactory.GetCommand(mUpdateQuery, cnn)
                    CompilaParametriUpdate(p, Comm)
                    Comm.ExecuteNonQuery()
                End If
            Catch ex As Exception
                mMyEx = ex
                Update = False
            End Try
        End Using
    End Function

End Class

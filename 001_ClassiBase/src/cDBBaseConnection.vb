''' <summary>
''' Wraps an ADO.NET connection for the database kind held in _dbType, creating an SqlConnection
''' only for SQL_Server, and forwards every IDbConnection member to it unchanged. cDBBaseCommand
''' unwraps this class to reach the provider connection, because the provider command accepts only
''' its own connection type. Dispose releases the wrapped connection once and drops the reference.
''' </summary>
Public Class cDBBaseConnection
    Implements IDbConnection, IDisposable

    ''' <summary>
    ''' This is Friend so that cDBBaseCommand can read it. It stays Nothing when _dbType matches no
    ''' case in the constructors.
    ''' </summary>
    Friend _connection As IDbConnection

    Public Sub New()
        Select Case _dbType
            Case DBType.SQL_Server
                _connection = New SqlClient.SqlConnection
        End Select
    End Sub
    Public Sub New(connectionString As String)
        Select Case _dbType
            Case DBType.SQL_Server
                _connection = New SqlClient.SqlConnection(connectionString)
        End Select
    End Sub

    Public Property ConnectionString As String Implements IDbConnection.ConnectionString
        Get
            Return _connection.ConnectionString
        End Get
        Set(value As String)
            _connection.ConnectionString = value
        End Set
    End Property

    Public ReadOnly Property ConnectionTimeout As Integer Implements IDbConnection.ConnectionTimeout
        Get
            Return _connection.ConnectionTimeout
        End Get
    End Property

    Public ReadOnly Property Database As String Implements IDbConnection.Database
        Get
            Return _connection.Database
        End Get
    End Property

    Public ReadOnly Property State As ConnectionState Implements IDbConnection.State
        Get
            Return _connection.State
        End Get
    End Property

    Public Sub Close() Implements IDbConnection.Close
        _connection.Close()
    End Sub

    Public Sub ChangeDatabase(databaseName As String) Implements IDbConnection.ChangeDatabase
        _connection.ChangeDatabase(databaseName)
    End Sub

    Public Sub Open() Implements IDbConnection.Open
        _connection.Open()
    End Sub

    Public Function BeginTransaction() As IDbTransaction Implements IDbConnection.BeginTransaction
        Return _connection.BeginTransaction
    End Function

    Public Function BeginTransaction(il As IsolationLevel) As IDbTransaction Implements IDbConnection.BeginTransaction
        Return _connection.BeginTransaction(il)
    End Function

    ''' <summary>
    ''' Returns the provider's own command, not a cDBBaseCommand wrapper.
    ''' </summary>
    Public Function CreateCommand() As IDbCommand Implements IDbConnection.CreateCommand
        Return _connection.CreateCommand()
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' After disposal the field is Nothing, so later calls through _connection raise a
                ' NullReferenceException instead of reaching the disposed object.
                If _connection IsNot Nothing Then _connection.Dispose()
                _connection = Nothing
            End If

        End If
        Me.disposedValue = True
    End Sub


    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
    End Sub
#End Region

End Class

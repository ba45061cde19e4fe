Partial Public Class cDBBaseCommand
    Implements IDbCommand, IDisposable

    ''' <summary>
    ''' This stays Nothing unless _dbType is SQL_Server, and then every member throws
    ''' NullReferenceException.
    ''' </summary>
    Private _command As IDbCommand

    Public Sub New()
        Select Case _dbType
            Case DBType.SQL_Server
                _command = New SqlClient.SqlCommand
        End Select
    End Sub


    Public Sub New(cmdText As String, connection As IDbConnection)
        Select Case _dbType
            Case DBType.SQL_Server
                ' A cDBBaseConnection hands on the SqlConnection it wraps. Nothing is passed
                ' through as Nothing.
                If TypeOf connection Is cDBBaseConnection Then connection = CType(connection, cDBBaseConnection)._connection
                _command = New SqlClient.SqlCommand(cmdText, CType(connection, SqlClient.SqlConnection))
        End Select
    End Sub
    Property Connection As IDbConnection Implements IDbCommand.Connection
        Get
            Return _command.Connection
        End Get
        Set(value As IDbConnection)
            ' The provider command takes its own connection type, the one a cDBBaseConnection wraps.
            If TypeOf value Is cDBBaseConnection Then value = CType(value, cDBBaseConnection)._connection
            _command.Connection = value
        End Set
    End Property

    Property Transaction As IDbTransaction Implements IDbCommand.Transaction
        Get
            Return _command.Transaction
        End Get
        Set(value As IDbTransaction)
            _command.Transaction = value
        End Set
    End Property

    Property CommandText As String Implements IDbCommand.CommandText
        Get
            Return _command.CommandText
        End Get
        Set(value As String)
            _command.CommandText = value
        End Set
    End Property

    Property CommandTimeout As Integer Implements IDbCommand.CommandTimeout
        Get
            Return _command.CommandTimeout
        End Get
        Set(value As Integer)
            _command.CommandTimeout = value
        End Set
    End Property

    Property CommandType As CommandType Implements IDbCommand.CommandType
        Get
            Return _command.CommandType
        End Get
        Set(value As CommandType)
            _command.CommandType = value
        End Set
    End Property

    Public ReadOnly Property Parameters As IDataParameterCollection Implements IDbCommand.Parameters
        Get
            Return _command.Parameters
        End Get
    End Property

    Property UpdatedRowSource As UpdateRowSource Implements IDbCommand.UpdatedRowSource
        Get
            Return _command.UpdatedRowSource
        End Get
        Set(value As UpdateRowSource)
            _command.UpdatedRowSource = value
        End Set
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing AndAlso _command IsNot Nothing Then
                _command.Dispose()
            End If
        End If
        ' The flag is set, so calling Dispose again does nothing more.
        Me.disposedValue = True
    End Sub

    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
    End Sub
#End Region

End Class

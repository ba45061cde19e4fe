''' <summary>
''' The IDbCommand members that run the command, forwarded to the provider command like the others.
''' </summary>
Partial Public Class cDBBaseCommand

    ''' <summary>
    ''' Each member passes straight through to the wrapped _command, so results, side effects and
    ''' exceptions are the provider command's own, with nothing checked or added here.
    ''' </summary>
    Public Sub Cancel() Implements IDbCommand.Cancel
        _command.Cancel()
    End Sub

    Public Sub Prepare() Implements IDbCommand.Prepare
        _command.Prepare()
    End Sub

    Public Function CreateParameter() As IDbDataParameter Implements IDbCommand.CreateParameter
        Return _command.CreateParameter()
    End Function

    Public Function ExecuteNonQuery() As Integer Implements IDbCommand.ExecuteNonQuery
        Return _command.ExecuteNonQuery()
    End Function

    Public Function ExecuteReader() As IDataReader Implements IDbCommand.ExecuteReader
        Return _command.ExecuteReader()
    End Function

    ''' <summary>
    ''' The CommandBehavior, for example CloseConnection or SingleRow, reaches the provider
    ''' unchanged.
    ''' </summary>
    Public Function ExecuteReader(behavior As CommandBehavior) As IDataReader Implements IDbCommand.ExecuteReader
        Return _command.ExecuteReader(behavior)
    End Function

    Public Function ExecuteScalar() As Object Implements IDbCommand.ExecuteScalar
        Return _command.ExecuteScalar()
    End Function
End Class

''' <summary>
''' Checks that cDBBaseCommand hands back the connection wrapper given to its constructor, and the
''' same wrapper again after the connection is cleared and set back. The shared _dbType is switched
''' to SQL Server for the test and restored afterwards.
''' </summary>
Public Class DBBaseTests

    <Fact>
    Public Sub Command_TakesTheConnectionWrapper_InItsConstructorAndItsConnection()
        Dim dbType As GlobalFunctions.DBType = GlobalFunctions._dbType
        GlobalFunctions._dbType = GlobalFunctions.DBType.SQL_Server
        Try
            Using conn As New cDBBaseConnection("Data Source=localhost;Initial Catalog=prova"),
                  cmd As New cDBBaseCommand("SELECT 1", conn)
                Assert.Equal(conn.ConnectionString, cmd.Connection.ConnectionString)
                cmd.Connection = Nothing
                cmd.Connection = conn
                Assert.Equal(conn.ConnectionString, cmd.Connection.ConnectionString)
            End Using
        Finally
            GlobalFunctions._dbType = dbType
        End Try
    End Sub

End Class

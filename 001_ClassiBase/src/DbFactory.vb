Imports System.Data.Common
Imports System.Data.SqlClient
Imports Npgsql
Imports NpgsqlTypes

''' <summary>
''' Gives the connection, command, adapter and parameter of the database that _dbType names:
''' SQL Server through SqlClient, PostgreSQL through Npgsql.
''' </summary>
Public Module DbFactory

    ''' <summary>
    ''' Each factory branches on the module-wide _dbType at call time, so it must be set before the
    ''' first call, as Main in fEtichette does; any value other than PostgreSQL yields the SqlClient
    ''' object.
    ''' </summary>
    Public Function GetConnection(ConnectionString As String) As DbConnection
        If _dbType = DBType.DB_POSTGRE_SQL Then Return New NpgsqlConnection(ConnectionString)
        Return New SqlConnection(ConnectionString)
    End Function

    Public Function GetCommand(CommandText As String, Connection As DbConnection) As DbCommand
        ' The connection is cast to the matching provider type, so it has to come from
        ' GetConnection under the same _dbType, or the cast throws InvalidCastException.
        If _dbType = DBType.DB_POSTGRE_SQL Then Return New NpgsqlCommand(CommandText, CType(Connection, NpgsqlConnection))
        Return New SqlCommand(CommandText, CType(Connection, SqlConnection))
    End Function

    Public Function GetDataAdapter() As DbDataAdapter
        If _dbType = DBType.DB_POSTGRE_SQL Then Return New NpgsqlDataAdapter()
        Return New SqlDataAdapter()
    End Function

    Public Function GetDataAdapter(SelectCommandText As String, Connection As DbConnection) As DbDataAdapter
        ' Only SelectCommand is set; the adapter's insert, update and delete commands stay empty.
        Dim da As DbDataAdapter = GetDataAdapter()
        da.SelectCommand = GetCommand(SelectCommandText, Connection)
        Return da
    End Function

    ''' <summary>
    ''' Adds a parameter of the given SQL Server type; on PostgreSQL the type is the matching one.
    ''' </summary>
    Public Function AddParameter(Comm As DbCommand, Name As String, Type As SqlDbType, Optional Size As Integer = 0) As DbParameter
        Dim p As DbParameter
        If _dbType = DBType.DB_POSTGRE_SQL Then
            p = New NpgsqlParameter(Name, NpgsqlTipo(Type))
        Else
            p = New SqlParameter(Name, Type)
        End If
        ' Size is applied only when positive, so the default 0 leaves the provider's own sizing in
        ' place.
        If Size > 0 Then p.Size = Size
        Comm.Parameters.Add(p)
        Return p
    End Function

    Private Function NpgsqlTipo(Type As SqlDbType) As NpgsqlDbType
        ' Maps each SqlDbType to a nearby PostgreSQL type, with several sharing one target:
        ' TinyInt and SmallInt both become Smallint, and any unlisted type, text types such as
        ' NVarChar included, falls to Varchar.
        Select Case Type
            Case SqlDbType.Bit : Return NpgsqlDbType.Boolean
            Case SqlDbType.TinyInt, SqlDbType.SmallInt : Return NpgsqlDbType.Smallint
            Case SqlDbType.Int : Return NpgsqlDbType.Integer
            Case SqlDbType.BigInt : Return NpgsqlDbType.Bigint
            Case SqlDbType.Real : Return NpgsqlDbType.Real
            Case SqlDbType.Float : Return NpgsqlDbType.Double
            Case SqlDbType.Decimal, SqlDbType.Money : Return NpgsqlDbType.Numeric
            Case SqlDbType.DateTime, SqlDbType.DateTime2, SqlDbType.SmallDateTime : Return NpgsqlDbType.Timestamp
            Case SqlDbType.Date : Return NpgsqlDbType.Date
            Case SqlDbType.UniqueIdentifier : Return NpgsqlDbType.Uuid
            Case SqlDbType.VarBinary, SqlDbType.Binary, SqlDbType.Image : Return NpgsqlDbType.Bytea
            Case Else : Return NpgsqlDbType.Varchar
        End Select
    End Function
End Module

' Stand-in for the contest's SQL Server, reached through System.Data.SqlClient (only the classes
' and members the programs call). The server's database is an SQLite file made from
' stubs/server.sql; the environment variable NAVAL_SERVER_DB names it, whatever server the
' connection string names. Without that file Open fails, as it does when the server can't be
' reached. The work goes through the Access stand-in's SQLite bridge (OleDb.vb), which runs the
' T-SQL that the programs send as it is, @name parameters bound by position.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection
        Inherits OleDb.OleDbConnection

        Public Sub New(ByVal connectionString As String)
            MyBase.New("Data Source=" & Environment.GetEnvironmentVariable("NAVAL_SERVER_DB"))
        End Sub
    End Class

    Public Class SqlCommand
        Inherits OleDb.OleDbCommand

        Public Sub New(ByVal cmdText As String, ByVal connection As SqlConnection)
            MyBase.New(cmdText, connection)
        End Sub

        Public Shadows Function ExecuteReader() As SqlDataReader
            Return MyBase.ExecuteReader()
        End Function

        Protected Overrides Function NewReader(ByVal rs As SqliteDataReader) As OleDb.OleDbDataReader
            Return New SqlDataReader(rs, Connection)
        End Function
    End Class

    Public Class SqlDataReader
        Inherits OleDb.OleDbDataReader

        Friend Sub New(ByVal rs As SqliteDataReader, ByVal connection As SqlConnection)
            MyBase.New(rs, connection)
        End Sub
    End Class

End Namespace

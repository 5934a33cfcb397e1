Imports Mono.Data.Sqlite

''' <summary>
''' The contest server for a test, as the SqlClient stand-in finds it: an SQLite file made afresh
''' from stubs/server.sql and named by NAVAL_SERVER_DB, or none, so the program runs offline.
''' </summary>
Public Module ServerDatabase

    Public ReadOnly ServerFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "server.db")

    Public Sub SetServer(ByVal blnUp As Boolean)
        File.Delete(ServerFile)
        Environment.SetEnvironmentVariable("NAVAL_SERVER_DB", If(blnUp, ServerFile, Nothing))
        If blnUp Then ServerValue(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "server.sql")))
    End Sub

    ''' <summary>
    ''' Runs SQL on the server's database and returns the first value it gives.
    ''' </summary>
    Public Function ServerValue(ByVal strSql As String) As Object
        Using conn As New SqliteConnection("Data Source=" & ServerFile & ";Pooling=False")
            conn.Open()
            Using cmd As New SqliteCommand(strSql, conn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module

' Downloads electronic contest logs from unread ELogs rows in a SQL Server database into the
' program's own log files, and mails replies to their senders. ReadSQLLogs walks the unread rows
' and builds a ClsStation for each one. It fills that station's QSOs through ReadQsos on a second
' connection, saves the log and writes a Cabrillo file, and only after the reader closes does it
' mark the rows read. FcnELogsWaiting counts unread ELogs rows and FcnELogReplys counts ELogReplys
' rows. FcnELogsReply mails each sender whose lEl is below 2, then records the reply by raising
' lEl to 2 and adding an ELogReplys row.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Module BasElLogs
    Public strElLokit As Collection
    Public LogFiles As New ClsLogs()

    Public intElogs As Long
    ''' <summary>
    ''' Each unread row becomes one saved log. A wait cursor shows for the whole run, and the
    ''' success box appears only after every row has been saved and marked. An error before the
    ''' marking loop leaves all rows of this run unread, including logs already saved, so the next
    ''' run processes them again.
    ''' </summary>
    Public Sub ReadSQLLogs()

        Cursor.Current = Cursors.WaitCursor
        Dim strCallsign As String
        Dim Sconn As New SqlConnection(connectionStringSQL)

        Try
            Sconn.Open()
            Dim strELogs As String = "SELECT * FROM ELogs where readed=0"

            Dim docmd As New SqlCommand(strELogs, Sconn)

            Dim dataReader As SqlDataReader = docmd.ExecuteReader()
            Dim logCount As Integer = 0
            Dim lngIds As New List(Of Long)
            While dataReader.Read()
                lngIds.Add(GetValueOrDefault(Of Long)(dataReader, "Id"))
                Dim st As New ClsStation
                With st
                    .lCallsign = GetValueOrDefault(Of String)(dataReader, "lCallsign")
                    strCallsign = .lCallsign
                    .lAddress = GetValueOrDefault(Of String)(dataReader, "lAddress")
                    .lAssisted = GetValueOrDefault(Of String)(dataReader, "lAssisted")
                    .lBand = GetValueOrDefault(Of String)(dataReader, "lBand")
                    .lClass = GetValueOrDefault(Of String)(dataReader, "lClass")
                    .lOperator = GetValueOrDefault(Of String)(dataReader, "lOperator")
                    ' The contest name is fixed for every downloaded log, whatever the row holds.
                    .lContest = "NAVAL"
                    .lName = GetValueOrDefault(Of String)(dataReader, "lname")
                    .lDuplicates = GetValueOrDefault(Of String)(dataReader, "lDuplicates")
                    .lOperators = GetValueOrDefault(Of String)(dataReader, "lOperators")
                    .lPower = GetValueOrDefault(Of String)(dataReader, "lPower")
                    .lMode = GetValueOrDefault(Of String)(dataReader, "lMode")
                    .lPoints = GetValueOrDefault(Of Integer)(dataReader, "lPoints")
                    .lMultiplayers = GetValueOrDefault(Of Integer)(dataReader, "lMultiplayers")
                    .lQSos = GetValueOrDefault(Of Integer)(dataReader, "lQSos")
                    .lEmail = GetValueOrDefault(Of String)(dataReader, "lEmail")
                    .lFilename = GetValueOrDefault(Of String)(dataReader, "lFilename")
                    .lEl = GetValueOrDefault(Of Integer)(dataReader, "lEl")
                    .l1points = GetValueOrDefault(Of Integer)(dataReader, "l1points")
                    .l10points = GetValueOrDefault(Of Integer)(dataReader, "l10points")
                    .lReference = GetValueOrDefault(Of String)(dataReader, "lReference")
                    ' Replaces the lFilename just read with one built from the callsign: OH2AB/p
                    ' becomes OH2AB_P E-log.cbr.
                    .lFilename = UCase(Replace(.lCallsign, "/", "_")) & " E-log.cbr"
                End With
                ' Class D logs use the SWL save routine and all others use the normal one. Both
                ' saves need the QSOs loaded first, so ReadQsos runs before either of them. An
                ' exception from ReadQsos jumps to the Catch before anything is saved for that
                ' row.
                If st.lClass = "D" Then
                    ReadQsos(st)
                    st.SubSaveLogSWL()
                Else
                    ReadQsos(st)
                    st.SubSaveLog()
                End If

                ' The Cabrillo file is written after the save, for every class.
                BasNavy.WriteCabrilloFromElog(st)
                logCount += 1
            End While
            dataReader.Close()
            ' This runs only after the reader is closed, because a connection cannot run another
            ' command while a reader on it is open. Only the rows read above are marked, so a log
            ' that arrived meanwhile stays unread.
            For Each lngId As Long In lngIds
                Dim cmdReaded As New SqlCommand("UPDATE ELogs set readed=1 where Id=@Id", Sconn)
                cmdReaded.Parameters.AddWithValue("@Id", lngId)
                cmdReaded.ExecuteNonQuery()
            Next

            MsgBox("E-Logs Downloaded Successfull!" & vbLf, MsgBoxStyle.Information, "E-Logs")

        Catch ex As Exception
            ' Inside a Catch block Visual Basic also fills the Err object from the exception,
            ' which is why LogError and the message box below can read Err.Number and
            ' Err.Description.
            Dim currentMethodName As String = Reflection.MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & currentMethodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & currentMethodName & ": " & ex.Message)
            Dim strMessage As String
            strMessage = "Error " & vbLf & Err.Number & vbLf & Err.Description & vbLf & Err.HelpFile & vbLf & Err.HelpContext
            MsgBox(strMessage, MsgBoxStyle.Exclamation, "Reading EL-Logs")
        Finally
            ' Runs after both success and failure, so the connection is closed and the cursor
            ' restored even when an error was shown.
            Sconn.Close()
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Uses its own connection because the caller's reader still holds the first one. Errors are
    ''' logged and rethrown, so the caller neither saves a log with only part of its QSOs nor
    ''' marks it read.
    ''' </summary>
    Private Sub ReadQsos(ByVal Station As ClsStation)
        Dim Sconn As New SqlConnection(connectionStringSQL)

        Try
            Sconn.Open()

            Dim strCallsign As String = Station.lCallsign
            ' QSOs are matched to their log by callsign and returned in date order, so the row
            ' indexes follow time order.
            Dim strEQsos As String = "SELECT * FROM EQsos where qLogKey=@qLogKey order by qDate"

            Dim docmd As New SqlCommand(strEQsos, Sconn)
            ' A callsign of Nothing is searched as an empty string.
            docmd.Parameters.AddWithValue("@qLogKey", If(strCallsign, ""))

            Dim dataReader As SqlDataReader = docmd.ExecuteReader()
            ' QSO indexes start at 1. Each row is first added to Station under its index, then its
            ' fields are filled through Item with that same index.
            Dim row As Integer = 1
            While dataReader.Read()

                With Station
                    .Add(row)
                    ' GetString throws on a NULL column, which ends the QSO read and the download.
                    .Item(row).qStation = dataReader.GetString(dataReader.GetOrdinal("qStation"))
                    .Item(row).qWdate = dataReader.GetString(dataReader.GetOrdinal("qWdate"))
                    .Item(row).qDate = dataReader.GetDateTime(dataReader.GetOrdinal("qDate"))
                    .Item(row).qUtc = dataReader.GetString(dataReader.GetOrdinal("qUTC"))
                    .Item(row).qCallsign = dataReader.GetString(dataReader.GetOrdinal("qCallsign"))
                    .Item(row).qMessageIn = dataReader.GetString(dataReader.GetOrdinal("qMessageIn"))
                    .Item(row).qMessageOut = dataReader.GetString(dataReader.GetOrdinal("qMessageOut"))
                    .Item(row).qRvd = dataReader.GetString(dataReader.GetOrdinal("qRvd"))
                    .Item(row).qSnd = dataReader.GetString(dataReader.GetOrdinal("qSnd"))
                    ' qBand is read as a Long and narrowed. CInt throws an OverflowException for a
                    ' value outside the Integer range, which ends the read the same way a NULL
                    ' column does.
                    .Item(row).qBand = CInt(GetValueOrDefault(Of Long)(dataReader, "qBand"))
                    .Item(row).qMode = dataReader.GetString(dataReader.GetOrdinal("qMode"))
                    .Item(row).qDupe = GetValueOrDefault(Of Integer)(dataReader, "qDupe")
                    ' The qPoint column is stored in the qPointx property.
                    .Item(row).qPointx = GetValueOrDefault(Of Integer)(dataReader, "qPoint")
                End With
                row += 1
            End While
            dataReader.Close()

        Catch ex As Exception
            Dim currentMethodName As String = Reflection.MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & currentMethodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & currentMethodName & ": " & ex.Message)
            Throw
        Finally
            Sconn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Counts unread logs by reading every matching row, so it sees the same set that ReadSQLLogs
    ''' would process at that moment. After a logged error, control falls out of the Try and the
    ''' function returns the default 0.
    ''' </summary>
    Public Function FcnELogsWaiting() As Long
        Dim intCont As Long
        Try
            Using Sconn As New SqlConnection(connectionStringSQL)
                Sconn.Open()
                Dim command As New SqlCommand("SELECT * FROM ELogs where readed=0", Sconn)
                Dim dataReader As SqlDataReader = command.ExecuteReader()
                While dataReader.Read()
                    intCont += 1
                End While
                dataReader.Close()
                Sconn.Close()
                Return intCont
            End Using

        Catch ex As Exception
            Dim currentMethodName As String = Reflection.MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & currentMethodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & currentMethodName & ": " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts all ELogReplys rows; FcnELogsReply adds one per mail sent. Like FcnELogsWaiting, it
    ''' returns 0 after a logged error.
    ''' </summary>
    Public Function FcnELogReplys() As Long
        Dim intCont As Long
        Try
            Using Sconn As New SqlConnection(connectionStringSQL)
                Sconn.Open()
                Dim command As New SqlCommand("SELECT * FROM ELogReplys", Sconn)
                Dim dataReader As SqlDataReader = command.ExecuteReader()
                While dataReader.Read()
                    intCont += 1
                End While
                dataReader.Close()
                Sconn.Close()
                Return intCont
            End Using

        Catch ex As Exception
            Dim currentMethodName As String = Reflection.MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & currentMethodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & currentMethodName & ": " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing unless replies are allowed and the service is not running. Each row with lEl
    ''' below 2 and a valid address gets a mail and then has lEl raised to 2, so a later call skips
    ''' it.
    ''' </summary>
    Public Sub FcnELogsReply()
        If Not AllowReply Then Exit Sub
        If ServiceRunning Then Exit Sub
        Try
            Using Sconn As New SqlConnection(connectionStringSQL)
                Sconn.Open()
                Dim selectCommand As New SqlCommand("SELECT lCallsign,lEmail FROM ELogs where lel<2", Sconn)
                Dim dataReader As SqlDataReader = selectCommand.ExecuteReader()
                While dataReader.Read()
                    ' GetString throws on a NULL callsign, which ends the whole pass through the
                    ' Catch. Mails already sent keep their updates.
                    Dim strCallsign As String = dataReader.GetString(dataReader.GetOrdinal("lCallsign"))
                    ' A NULL address reads as "", which is not valid, so that row is passed by.
                    Dim strEmail As String = If(GetValueOrDefault(Of String)(dataReader, "lEmail"), "")
                    If BasNavy.IsItValidEmailAddress(strEmail) Then
                        SendMailfromELog(strEmail, strCallsign)
                        ' A second connection is needed because dataReader still holds Sconn.
                        Using Sconn2 As New SqlConnection(connectionStringSQL)
                            Sconn2.Open()
                            ' The mail goes out before this update, so if the update fails the row
                            ' keeps lEl below 2 and the next call mails it again. The match is by
                            ' callsign, so every ELogs row with that callsign is raised to 2.
                            Dim updateCommand As New SqlCommand("UPDATE ELogs set lel=2 where lCallsign=@lCallsign", Sconn2)
                            updateCommand.Parameters.AddWithValue("@lCallsign", strCallsign)
                            updateCommand.ExecuteNonQuery()

                            Dim insertCommand As New SqlCommand("insert into ELogReplys (station) values (@station)", Sconn2)
                            insertCommand.Parameters.AddWithValue("@station", strCallsign)
                            insertCommand.ExecuteNonQuery()
                        End Using
                    End If
                End While
                dataReader.Close()
                Sconn.Close()
            End Using

        Catch ex As Exception
            Dim currentMethodName As String = Reflection.MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & currentMethodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & currentMethodName & ": " & ex.Message)
        End Try
    End Sub

End Module

' Sends the station's own log, and runs the form's data entry, against a database of QSOs. Both
' log menu commands check that a callsign and a valid email are set. Unless FcnCheckAllowTest
' returns True, they also need FcnCheckQsosDateTimes to pass before SendOwnLogX packs Parameters,
' counts and every QSO row into a ClsStation and calls SubSaveLogToServerSWL. Each count helper
' opens its own connection from strConnectCommand, runs one query, closes the connection in
' Finally, and logs and returns 0 or "" on error. The text box handlers share str2stRef and colref
' to fill TextBox3 and TextBox2 and to move focus toward Button1.
Imports System.Data.OleDb
Imports System.Reflection

Partial Public Class FrmLogo
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "MENU EVENTS"
    ''' <summary>
    ''' Checks run in this order: callsign, then email, then QSO times. If TextBox4 is empty, the
    ''' form switches to tab 1 before the message shows. SendOwnLogX gets its default CheckLog of 0.
    ''' </summary>
    Private Sub ContestLogToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ContestLogToolStripMenuItem1.Click
        If TextBox4.Text = "" Then
            TabControl1.SelectedIndex = 1
            MsgBox("Please enter your callsign to proceed.", MsgBoxStyle.Critical, "Callsign Needed")
            Return
        End If

        If Not IsItValidEmailAddress(Parameters.parEmail) Then
            MsgBox("Verify your email address in the parameters", MsgBoxStyle.Critical, "Missing E-Mail address")
            Return
        Else
            If FcnCheckAllowTest() Then
                SendOwnLogX()
            Else
                If FcnCheckQsosDateTimes() Then
                    SendOwnLogX()
                Else
                    MsgBox("Some Qsos times outside of Contest, Check Your Qsos", MsgBoxStyle.Critical, "Check again")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like the contest log handler, but passes 1 so the log goes out with lCheckLog set.
    ''' Here the message shows before the tab switches.
    ''' </summary>
    Private Sub ForCheckLogOnlyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ForCheckLogOnlyToolStripMenuItem.Click
        If TextBox4.Text = "" Then
            MsgBox("Please enter your callsign to proceed.", MsgBoxStyle.Critical, "Callsign Needed")
            TabControl1.SelectedIndex = 1
            Return
        End If
        If Not IsItValidEmailAddress(Parameters.parEmail) Then
            MsgBox("Verify your email address in the parameters", MsgBoxStyle.Critical, "Missing E-Mail address")
            Return
        Else
            If FcnCheckAllowTest() Then
                SendOwnLogX(1)
            Else
                If FcnCheckQsosDateTimes() Then
                    SendOwnLogX(1)
                Else
                    MsgBox("Some Qsos times outside of Contest, Check Your Qsos", MsgBoxStyle.Critical, "Check again")
                End If
            End If
        End If
    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs) Handles Label4.Click

    End Sub

#End Region

    ''' <summary>
    ''' When True, the TextBox10 LostFocus handler returns at once, without copying str2stRef or
    ''' moving focus.
    ''' </summary>
    Private blnStay As Boolean

    ''' <summary>
    ''' str2stRef is used once and then cleared, so a later event cannot overwrite TextBox3 again.
    ''' Focus only moves to TextBox3 when TextBox10 holds text.
    ''' </summary>
    Private Sub TextBox10_LostFocus(sender As Object, e As EventArgs) Handles TextBox10.LostFocus
        If blnStay Then Return
        If str2stRef <> "" Then
            TextBox3.Text = str2stRef
            str2stRef = ""
        End If
        If Len(TextBox10.Text) > 0 Then TextBox3.Focus()
    End Sub

    ''' <summary>
    ''' Counts the distinct callsigns that appear on either side of a 10-point QSO. The GROUP BY
    ''' returns one row per callsign, and only rows are counted; TotalCount is not read. Example:
    ''' 10-point QSOs A–B and A–C group into A, B and C, so the result is 3.
    ''' </summary>
    Function FcnMultiPlayers1() As Long
        Dim lngCount As Integer = 0
        Dim Ocnx = CreateConnection(strConnectCommand)
        Ocnx.Open()
        Dim strSQL As String = "SELECT CombinedCallsigns, COUNT(*) AS TotalCount FROM (SELECT qCallsign1 AS CombinedCallsigns FROM Qsos WHERE qPoints = 10 UNION ALL SELECT qCallsign2 AS CombinedCallsigns FROM Qsos WHERE qPoints = 10) AS SubQuery GROUP BY CombinedCallsigns"
        Try
            Dim reader1 As IDataReader = ExecuteReader(strSQL, Ocnx)
            While reader1.Read()
                lngCount += 1
            End While

            FcnMultiPlayers1 = lngCount

        Catch ex As Exception
            Dim methodName As String = MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return 0
        Finally
            Ocnx.Close()
        End Try

    End Function

    ''' <summary>
    ''' Count(*) gives one row, and its value is returned from inside the loop. Exit Function still
    ''' passes through Finally, which closes the connection. If no row is read, the function returns
    ''' the default 0.
    ''' </summary>
    Function CountOnePointQsos() As Long
        Dim Ocnx = CreateConnection(strConnectCommand)
        Ocnx.Open()
        Try
            Dim rdr = ExecuteReader("SELECT Count(*) FROM qsos where qPoints=1", Ocnx)
            While rdr.Read
                CountOnePointQsos = rdr.GetValue(0)
                Exit Function
            End While
            rdr.Close()
        Catch ex As Exception
            Dim methodName As String = MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return 0
        Finally
            Ocnx.Close()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as CountOnePointQsos, over all rows of qsos with no filter.
    ''' </summary>
    Function FcnTotalQsos1() As Long
        Dim Ocnx = CreateConnection(strConnectCommand)
        Ocnx.Open()
        Try
            Dim rdr = ExecuteReader("Select Count(*) FROM qsos", Ocnx)
            While rdr.Read
                FcnTotalQsos1 = rdr.GetValue(0)
                Exit Function
            End While
            rdr.Close()
        Catch ex As Exception
            Dim methodName As String = MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return 0
        Finally
            Ocnx.Close()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, counting only rows whose qPoints is 10. The result is an Integer, where the
    ''' other counters return Long.
    ''' </summary>
    Function CountTenPointQsos() As Integer
        Dim Ocnx = CreateConnection(strConnectCommand)
        Ocnx.Open()
        Try
            Dim rdr = ExecuteReader("SELECT Count(*) FROM qsos where qPoints=10", Ocnx)
            While rdr.Read
                CountTenPointQsos = rdr.GetValue(0)
                Exit Function
            End While
            rdr.Close()
        Catch ex As Exception
            Dim methodName As String = MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return 0
        Finally
            Ocnx.Close()
        End Try
    End Function

    ''' <summary>
    ''' Shows the form modally, so this handler waits until it closes.
    ''' </summary>
    Private Sub MultiplayersToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles MultiplayersToolStripMenuItem1.Click
        FrmMultiplayers.ShowDialog()
    End Sub

    ''' <summary>
    ''' On Tab or Enter, focus goes to Button1 if TextBox3 is already filled, and to TextBox3
    ''' otherwise. e.Handled is never set, so every key still reaches the text box.
    ''' </summary>
    Private Sub TextBox10_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox10.KeyPress
        Select Case e.KeyChar
            Case ControlChars.Tab, ControlChars.Cr
                ' Handle the Tab key press event
                If TextBox3.Text <> "" Then
                    Button1.Focus()
                Else
                    TextBox3.Focus()
                End If
            Case Else
                Return
        End Select
    End Sub

    ''' <summary>
    ''' On Tab or Enter, focus moves to Button1 only when TextBox3 has text; otherwise it stays put.
    ''' </summary>
    Private Sub TextBox3_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox3.KeyPress
        Select Case e.KeyChar
            Case ControlChars.Tab, ControlChars.Cr
                ' Handle the Tab key press event
                If TextBox3.Text <> "" Then
                    Button1.Focus()
                End If
            Case Else
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Timer1 is off while the five fields are copied into Parameters and saved, and is turned back
    ''' on afterward.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Timer1.Enabled = False
        Parameters.parCallsign = TextBox4.Text
        Parameters.parMemberNro = TextBox5.Text
        Parameters.parName = TextBox6.Text
        Parameters.parAddress = TextBox7.Text
        Parameters.parEmail = TextBox9.Text
        SubSaveParametersFromLogger()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Needs at least two entries in colref and a non-empty TextBox2. The first message logged for
    ''' the TextBox1 callsign wins; &amp; "" turns a Nothing result into "". Without one, colref is
    ''' walked from its last index down to 1. The first entry that differs from TextBox2 is shown
    ''' and removed, so repeated clicks step through the remaining entries.
    ''' </summary>
    Private Sub Label37_Click(sender As Object, e As EventArgs) Handles Label37.Click
        Dim strFirstMessage As String
        If colref.Count <= 1 Then Return
        If TextBox2.Text = "" Then Return
        strFirstMessage = FcnFirstMessageSWL(TextBox1.Text) & ""
        If strFirstMessage = "" Then
            For intCounter = colref.Count To 1 Step -1
                If colref(intCounter) <> TextBox2.Text Then
                    TextBox2.Text = colref(intCounter)
                    colref.Remove(intCounter)
                    Return
                End If
            Next
        Else
            TextBox2.Text = strFirstMessage
        End If

    End Sub

    ''' <summary>
    ''' Does nothing while lngEditMode is above 0. Otherwise it updates member status on every
    ''' change, applies a pending str2stRef once, and refreshes the grid only when CheckBox1 is
    ''' checked.
    ''' </summary>
    Private Sub TextBox10_TextChanged(sender As Object, e As EventArgs) Handles TextBox10.TextChanged
        If lngEditMode > 0 Then Return
        SetMemberStatus1()
        If str2stRef <> "" Then
            TextBox3.Text = str2stRef
            str2stRef = ""
        End If
        If CheckBox1.Checked Then
            ListGridViewing()
        End If
    End Sub

    ''' <summary>
    ''' OleDb placeholders bind by position, so the callsign is added twice, once for each ?. UNION
    ''' drops repeated messages. TOP 1 has no ORDER BY, so the query does not fix which message
    ''' comes back. With no match, ExecuteScalar yields Nothing, and callers append "" to it.
    ''' </summary>
    Private Function FcnFirstMessageSWL(strCallsign As String) As String
        Dim ocnx = CreateConnection(strConnectCommand)

        ocnx.Open()

        Dim strsql As String = "SELECT TOP 1 qMsg FROM (SELECT qMsg1 AS qMsg FROM qsos WHERE qCallsign1 = ? UNION SELECT qMsg2 AS qMsg FROM qsos WHERE qCallsign2 = ?) As CombinedMessages"

        Try
            Dim cmd = New OleDbCommand(strsql, ocnx)
            cmd.Parameters.AddWithValue("?", strCallsign & "")
            cmd.Parameters.AddWithValue("?", strCallsign & "")
            FcnFirstMessageSWL = cmd.ExecuteScalar
        Catch ex As Exception
            Dim methodName As String = MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return ""
        Finally
            ocnx.Close()
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Label37_Click, but looks up TextBox10's callsign and cycles TextBox3 through colref.
    ''' </summary>
    Private Sub Label15_Click(sender As Object, e As EventArgs) Handles Label15.Click
        Dim strFirstMessage As String
        If colref.Count <= 1 Then Return
        If TextBox3.Text = "" Then Return
        strFirstMessage = FcnFirstMessageSWL(TextBox10.Text) & ""
        If strFirstMessage = "" Then
            For intCounter = colref.Count To 1 Step -1
                If colref(intCounter) <> TextBox3.Text Then
                    TextBox3.Text = colref(intCounter)
                    colref.Remove(intCounter)
                    Return
                End If
            Next
        Else
            TextBox3.Text = strFirstMessage
        End If
    End Sub

    ''' <summary>
    ''' CheckLog is 0 from the contest log menu and 1 from the check-log menu. Header fields come
    ''' from Parameters and fixed values, totals come from the count helpers, and every QSO becomes
    ''' one numbered item.
    ''' </summary>
    Sub SendOwnLogX(Optional CheckLog As Integer = 0)
        Dim oSend As New ClsStation
        Dim cnn As IDbConnection = Nothing

        Cursor.Current = Cursors.WaitCursor

        Try
            oSend.lCallsign = Parameters.parCallsign

            ' Flattens the address onto one line. CRLF pairs are replaced first, then any lone LF,
            ' so "Street 1" CRLF "Town" becomes "Street 1,Town".
            oSend.lAddress = Parameters.parAddress.Replace(vbNewLine, ",").Replace(vbLf, ",")
            oSend.lAssisted = ""
            oSend.lBand = ""
            oSend.lClass = "D"
            oSend.lOperator = Parameters.parName


            oSend.lContest = "NAVAL"
            oSend.lName = Parameters.parName
            oSend.lDuplicates = ""
            oSend.lOperators = ControlChars.Quote
            oSend.lPower = ""
            oSend.lMode = ""
            oSend.lQSos = FcnTotalQsos1()
            oSend.lEmail = Parameters.parEmail
            oSend.lFilename = "E-Log"
            oSend.lEl = "1"
            oSend.lCheckLog = CheckLog
            oSend.lReference = Parameters.parMemberNro
            oSend.lMember = "SWL Station"

            ' Each distinct band gives one group row. Exactly one group means Single Band; zero or
            ' several give All Band.
            Dim NumRows = GetRowCountOld("Select Count(qBand) from Qsos Group by qBand")

            If NumRows = 1 Then
                oSend.lOpBand = "Single Band"
            Else
                oSend.lOpBand = "All Band"
            End If

            ' With more than one mode the log is Mixed; otherwise the single grouped qMode value
            ' is used.
            Dim NumRowsMode = GetRowCountOld("Select Count(qMode) from Qsos Group by qMode")

            If NumRowsMode > 1 Then
                oSend.lOpMode = "Mixed"
            Else
                oSend.lOpMode = GetDataRowWithSQL("Select qMode from Qsos Group by qMode")
            End If

            oSend.l1points = CountOnePointQsos()
            oSend.l10points = CountTenPointQsos()
            ' Points are one-point QSOs plus ten times ten-point QSOs; 12 and 3 give 12 + 30 = 42.
            ' Each call reopens a connection and runs its query again.
            oSend.lPoints = CountOnePointQsos() + (10 * CountTenPointQsos())
            oSend.lMultiplayers = FcnCountSWLMultiplayers()

            cnn = CreateConnection(strConnectCommand)
            cnn.Open()
            Dim cmdT = New OleDbCommand("SELECT * FROM Qsos order by qDate", cnn)
            Dim readerT As OleDbDataReader = cmdT.ExecuteReader()
            ' Items are keyed 1..n in qDate order. Each date is split into a yyyy-MM-dd day and an
            ' HHmm time, so 14:05 becomes "1405". qCallsign1, qMsg1 and qReport1 fill the station
            ' and sent fields, while qCallsign2, qMsg2 and qReport2 fill the worked and received
            ' fields.
            Dim iQso As Integer = 0
            While readerT.Read()
                iQso += 1
                oSend.Add(iQso)
                With oSend.Item(iQso)
                    .qLogKey = Parameters.parCallsign

                    .qWdate = Format(GetValueOrDefault(Of Date)(readerT, "qDate"), "yyyy-MM-dd")
                    .qDate = GetValueOrDefault(Of Date)(readerT, "qDate")
                    .qUtc = Format(GetValueOrDefault(Of Date)(readerT, "qDate"), "HHmm")
                    .qStation = GetValueOrDefault(Of String)(readerT, "qCallsign1")
                    .qCallsign = GetValueOrDefault(Of String)(readerT, "qCallsign2")
                    .qMessageIn = GetValueOrDefault(Of String)(readerT, "qMsg2")
                    .qMessageOut = GetValueOrDefault(Of String)(readerT, "qMsg1")
                    .qRvd = GetValueOrDefault(Of String)(readerT, "qReport2")
                    .qSnd = GetValueOrDefault(Of String)(readerT, "qReport1")
                    .qBand = GetValueOrDefault(Of Long)(readerT, "qBand")
                    .qMode = GetValueOrDefault(Of String)(readerT, "qMode")
                    .qDupe = GetValueOrDefault(Of Integer)(readerT, "qDupe")
                    .qPointx = GetValueOrDefault(Of Integer)(readerT, "qPoints")
                End With
            End While
            readerT.Close()
            cnn.Close()

            ' Runs only after every row has been read and the connection closed. An exception here
            ' skips the success message.
            oSend.SubSaveLogToServerSWL()

            Dim strMsg As String
            ' AllowReply decides whether the success text also promises an email confirmation.
            If AllowReply Then strMsg = String.Format("E-Log Updated Successfull!" & vbNewLine & vbNewLine & "You will receive an email confirmation.") Else strMsg = String.Format("E-Log Updated Successfull!")
            MsgBox(strMsg & vbLf, MsgBoxStyle.Information, "E-log")
        Catch ex As Exception
            Dim methodName As String = MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            ' Builds the message from the VB Err object, which shows the number, description and
            ' help data set for this exception.
            Dim strMsg As String = "Error " & vbLf & Err.Number & vbLf & Err.Description & vbLf & Err.HelpFile & vbLf & Err.HelpContext
            MsgBox(strMsg, MsgBoxStyle.Exclamation, "Sending E-Log")
        Finally

            ' Closing the connection also ends its reader when a read failed.
            If cnn IsNot Nothing Then cnn.Close()
            ' The cursor goes back to normal whether the send worked or failed.
            Cursor.Current = Cursors.Default

        End Try

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the designer's component container only on an explicit dispose. The base
        ' Dispose runs in Finally even if that throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

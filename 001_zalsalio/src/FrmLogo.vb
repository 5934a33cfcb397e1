' Main window of a contest logger backed by an Access database, with a setup tab for station data
' and a logging tab for QSOs. The constructor picks the database file and provider, builds the
' connection string and creates the database when needed. It then loads the stored parameters into
' the setup fields and fills the grid and score labels through SubRefreshAll. A QSO is entered in
' TextBox1 (callsign) and TextBox2 (received message), checked by SubWriteQso for empty fields and
' dupes, and written by SubSaveQso as an INSERT, or as an UPDATE when lngEditMode holds the Id of
' a row chosen in the grid. Each save, delete or import ends in SubRefreshAll, which reloads the
' grid, recounts the score and resets the entry fields. The form shares Parameters,
' strConnectCommand, colref and str1stRef with the helper routines it calls.
Imports System.ComponentModel
Imports System.IO
Public Class FrmLogo
    ''' <summary>
    ''' Row index of the last mouse-up in DataGridView1, set in DataGridView1_CellMouseUp before the
    ''' header-row check.
    ''' </summary>
    Public selectedRowIndex As Integer

    ''' <summary>
    ''' Id of the qsos row being edited or deleted. Zero means the entry fields describe a new QSO.
    ''' SubSaveQso, FcnIsItDupe and TextBox1_TextChanged all branch on it, and it goes back to 0
    ''' after a successful save, a right-click action or Button3.
    ''' </summary>
    Private lngEditMode As Long = 0
    Dim Bln64bit As Boolean = False
    ''' <summary>
    ''' True only between the field checks and the dupe decision in SubWriteQso. While it is set,
    ''' TextBox1_LostFocus returns at once, without moving focus or filling the message.
    ''' </summary>
    Dim blnStay As Boolean
    Dim blnLoaded As Boolean = False

    ''' <summary>
    ''' Lets the first Timer1 tick run the member-list check. It is cleared before the check runs,
    ''' so later ticks skip it.
    ''' </summary>
    Dim blnDoOnes As Boolean = True

    ''' <summary>
    ''' Runs setup in a fixed order: database choice, connection string, database creation, log
    ''' file, server check, parameters, first refresh and member list. Any exception is logged, and
    ''' construction still goes on to ChkStyle and starts the timer.
    ''' </summary>
    Public Sub New()
        Try
            InitializeComponent()
            ' Picks the file and provider pair: the ACE provider with the .accdb file when
            ' Bln64bit is set, otherwise the Jet provider with the .mdb file.
            If Bln64bit = True Then  '64bit database needed
                CheckSystemCompatibility(True)
                strDatabase = "Naval Logger.accdb"
                strProvider = "Provider=Microsoft.ACE.OLEDB.12.0;"

            Else  'Old version database needed
                strDatabase = "Naval Logger.mdb"
                strProvider = "Provider=Microsoft.Jet.OLEDB.4.0;"
            End If

            strProgamName = "Naval Logger"
            strIniFile = "Naval Logger.ini"
            strLogfile = "Naval Logger.log"
            strConnectCommand = ""

            If strConnectCommand = "" Then
                ' The folder, file name and provider are joined with no separator added, so
                ' strAppFolder must end in a path separator for Data Source to name the right
                ' file.
                strConnectCommand = strProvider & "Data Source=" & strAppFolder & strDatabase
                ' Luodaan uusi tietokanta tarvittaessa
                If CreateNewAccessDatabase(strAppFolder & strDatabase, strProvider, False) = True Then
                    SubCreateNavalLoggerDatabase()
                    Do Until blnDatabaseCreated = True
                        Application.DoEvents()
                        Threading.Thread.Sleep(10)
                    Loop

                End If
                ' If the file is still absent after creation was tried, the user is told and End
                ' stops the whole process.
                If My.Computer.FileSystem.FileExists(strAppFolder & strDatabase) = False Then
                    MsgBox("Database " & strDatabase & " Not found", vbExclamation, "Database Failed")
                    End
                End If
            Else
            End If


            blnNoLogwriting = True
            blnNoLogwriting = False
            SubCreateLogIfnot()

            ' Hides the member-update and e-log menu items when the server check fails.
            ' SubRefreshAll repeats this visibility check on every refresh.
            If FcnIsSQLServerLive() = False Then
                UpdateMemberlistToolStripMenuItem.Visible = False
                SendLogDirectAsELogToolStripMenuItem.Visible = False
            Else
                SendLogDirectAsELogToolStripMenuItem.Enabled = True
            End If

            SubReadContestParameters()
            ' SetParameters must run before SubRefreshAll, because the refresh reads TextBox5
            ' (member number) to decide what TextBox3 sends as the outgoing message.
            SetParameters()
            SubRefreshAll()
            Members = Nothing
            Members = New ClsAccesMembers
            Members.SubReadMembers()

            ' With no own callsign stored, the form opens on the setup tab (index 1).
            ' TabControl1_SelectedIndexChanged then keeps it there until TextBox4 is filled.
            If TextBox4.Text = "" Then
                TabControl1.SelectedIndex = 1
            Else
                TabControl1.SelectedIndex = 0
            End If

            If FcnDeadlineOver() = True Then
                SendLogDirectAsELogToolStripMenuItem.Enabled = False

            End If

            ' Final state of the e-log item: disabled when AllowELogs is False, otherwise enabled
            ' only while FcnDeadlineOver is False.
            If Not AllowELogs Then
                SendLogDirectAsELogToolStripMenuItem.Enabled = False
            Else
                SendLogDirectAsELogToolStripMenuItem.Enabled = Not FcnDeadlineOver()
            End If

            ' Real Time starts checked only when FcnCheckContestTime holds. While it is checked,
            ' Timer1 keeps the date picker at the current UTC time.
            ChkRealTime.Checked = FcnCheckContestTime()

            Me.DoubleBuffered = True

            If Bln64bit = False Then
                Me.Text = "Naval Contest Logger " & My.Application.Info.Version.ToString & vbTab & "32-bit version"
            Else
                Me.Text = "Naval Contest Logger " & My.Application.Info.Version.ToString & vbTab & "64-bit version"
            End If
        Catch ex As Exception
            LogError(Err, "Loading program")
        End Try

        ' These steps sit outside the Try, so styling, the timer and the loaded flag are set even
        ' when a step above threw.
        ChkStyle()
        Timer1.Enabled = True
        blnLoaded = True
    End Sub

    ''' <summary>
    ''' Band and mode are copied into Parameters on closing, and Parameters, serial included, is stored.
    ''' </summary>
    Private Sub FrmLogo_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Parameters.parMode = CboMode.Text
        Parameters.parBand = CboBand.Text
        SubSaveParametersFromLogger()

    End Sub

    ''' <summary>
    ''' Reads the stored parameters and copies them into the setup fields and the band and mode
    ''' combos. Button2_Click writes the same fields back the other way.
    ''' </summary>
    Private Sub SetParameters()


        SubReadParametersToLogger()

        TextBox4.Text = Parameters.parCallsign
        TextBox5.Text = Parameters.parMemberNro
        TextBox6.Text = Parameters.parName
        TextBox7.Text = Parameters.parAddress
        TextBox8.Text = Parameters.parOperators
        TextBox9.Text = Parameters.parEmail
        ' parClass may hold a single letter or a full class text. fcnClassInfo expands a letter
        ' and passes any other text through unchanged.
        ComboBox1.Text = fcnClassInfo(Parameters.parClass)

        CboBand.Text = Parameters.parBand
        CboMode.Text = Parameters.parMode

        ' Exactly one of the two radio buttons is checked, taken from the stored boolean.
        If Parameters.parSingleClub Then
            RadioButton1.Checked = True
        Else
            RadioButton2.Checked = True
        End If


    End Sub

    ''' <summary>
    ''' Sets the date picker to the current UTC time, then applies colours, fonts and the tab
    ''' position, and finally restyles every label on the form.
    ''' </summary>
    Private Sub ChkStyle()

        DateTimePicker1.Value = DateTime.UtcNow

        TabControl1.TabPages(0).BackColor = Color.Transparent
        TabControl1.TabPages(1).BackColor = Color.Transparent
        TabControl1.Location = New Point(3, 27)

        ChkRealTime.Font = FONTHeaderFont

        RadioButton1.Font = FONTHeaderFont
        RadioButton1.ForeColor = ColHeaderForeColor
        RadioButton2.Font = FONTHeaderFont
        RadioButton2.ForeColor = ColHeaderForeColor

        SubModifyLabels(Me)

    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first from parentControl. The style choice depends on the
    ''' parent's name, not the label's. A label whose direct container is GroupBox1 gets the header
    ''' colour and Segoe UI Semibold 9, while a label inside a panel nested within GroupBox1 gets
    ''' the ordinary label style.
    ''' </summary>
    Private Sub SubModifyLabels(parentControl As Control)
        For Each ctrl As Control In parentControl.Controls

            Select Case parentControl.Name
                Case "GroupBox1"


                    ' if Label or something
                    If TypeOf ctrl Is Label Then
                        Dim lbl As Label = DirectCast(ctrl, Label)
                        lbl.ForeColor = ColHeaderForeColor
                        ' Each matching label gets a new Font object of its own.
                        lbl.Font = New Font("Segoe UI Semibold", 9, FontStyle.Regular)
                    End If
                Case Else

                    ' if Label or something
                    If TypeOf ctrl Is Label Then
                        Dim lbl As Label = DirectCast(ctrl, Label)
                        lbl.ForeColor = ColLabelForeColor
                        lbl.Font = FONTLabelFont
                    End If
            End Select

            ' Recurses into every child, labels included, so containers at any depth are covered.
            SubModifyLabels(ctrl)
        Next
    End Sub

    Private Sub SubProgrammersTestArea()

    End Sub

    ''' <summary>
    ''' Shows the version, the full connection string and its provider segment in a message box,
    ''' then writes a trace. For example, with "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=..."
    ''' providerIndex is 0 and endIndex is the first ";", giving "Provider=Microsoft.Jet.OLEDB.4.0".
    ''' The string must contain "Provider=" with a ";" after it, or the IndexOf/Substring pair
    ''' throws.
    ''' </summary>
    Private Sub DataBaseFailure()
        Dim connectString As String = strConnectCommand

        ' Etsitään provider osuus connectio stringista
        Dim providerIndex As Integer = connectString.IndexOf("Provider=")
        Dim endIndex As Integer = connectString.IndexOf(";", providerIndex)
        Dim providerString As String = connectString.Substring(providerIndex, endIndex - providerIndex)

        Dim ohjelmaVersio As String = My.Application.Info.Version.ToString()
        Dim providerTieto As String = "Create And use Naval Logger.ini To correct ConnectionString"
        ' {1} is vbCrLf and each line also ends in vbCrLf, so the items appear with a blank line
        ' between them.
        Dim message As String = String.Format(
            "Version: {0}{1}" & vbCrLf &
            "Connectiostring: {2}{1}" & vbCrLf &
            "{3}{1}" & vbCrLf &
            "{4}",
            ohjelmaVersio,
            vbCrLf,
            connectString,
            providerString,
            providerTieto)

        MessageBox.Show(message, "Database connection failure",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)

        WriteTrace()

    End Sub

    ''' <summary>
    ''' Score is one-point QSOs plus ten times ten-point QSOs. For example, 12 one-point and 3
    ''' ten-point QSOs give 12 + 30 = 42 points, and with 5 multipliers Label22 shows 210. With no
    ''' multipliers Math.Max uses 1, so Label22 shows 42. Any zero count shows as an empty label.
    ''' </summary>
    Private Sub CountStatistic()

        lngTotalQsos = FcnTotalQsos()
        lng1points = Fcn1pQsos()
        lng10points = Fcn10pQsos()
        lngTotalPoints = (lng1points + 10 * lng10points)
        Dim intMultiplayers As Integer = CInt(FcnMultiPlayers())

        Label23.Text = If(lngTotalQsos = 0, "", lngTotalQsos.ToString("#,##0"))
        Label24.Text = If(lng1points = 0, "", lng1points.ToString("#,##0"))
        Label25.Text = If(lng10points = 0, "", lng10points.ToString("#,##0"))
        Label26.Text = If(lngTotalPoints = 0, "", lngTotalPoints.ToString("#,##0"))
        Label27.Text = If(intMultiplayers = 0, "", intMultiplayers.ToString("##0"))
        Label22.Text = If(lngTotalPoints = 0, "", (lngTotalPoints * Math.Max(intMultiplayers, 1)).ToString("#,##0"))

    End Sub

    ''' <summary>
    ''' Reloads the grid and the score, re-checks the server for menu visibility, sets the outgoing
    ''' message, clears the callsign and message fields, and resets the default reports for the
    ''' mode. SuspendLayout/ResumeLayout wrap these steps so the form redraws once.
    ''' </summary>
    Private Sub SubRefreshAll()
        Me.SuspendLayout()
        ListGridViewing()
        CountStatistic()

        If FcnIsSQLServerLive() Then
            UpdateMemberlistToolStripMenuItem.Visible = True
            SendLogDirectAsELogToolStripMenuItem.Visible = True
        Else
            UpdateMemberlistToolStripMenuItem.Visible = False
            SendLogDirectAsELogToolStripMenuItem.Visible = False
        End If

        ' Lifts a zero counter to 1, so the first serial shown is "001".
        If Parameters.parLatestMsgOut = 0 Then Parameters.parLatestMsgOut = 1
        ' With a member number entered, that number is sent as the message and TextBox3 is locked.
        ' Otherwise the serial counter is shown and can be edited. The format "00#" pads to three
        ' digits: 7 becomes "007", 42 becomes "042", and 1234 stays "1234".
        If Trim(TextBox5.Text) <> "" Then
            TextBox3.Text = TextBox5.Text
            TextBox3.ReadOnly = True
        Else
            TextBox3.Text = TextBox5.Text
            TextBox3.ReadOnly = False
            TextBox3.Text = Parameters.parLatestMsgOut.ToString("00#")
        End If

        TextBox1.Text = ""
        TextBox2.Text = ""

        TextBox1.Focus()
        strMemberName = ""
        Label39.Text = ""


        ' CW uses the three-digit report 599 and other modes use 59. CboMode_SelectedIndexChanged
        ' and Button3_Click apply the same rule.
        If CboMode.Text = "CW" Then
            CboSent.Text = "599"
            CboRec.Text = "599"
        Else
            CboSent.Text = "59"
            CboRec.Text = "59"
        End If

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Looks up the typed callsign in the members table through FcnReferenceListFromCall, which
    ''' also refills colref, str1stRef and Label39. A hit titles the group box with the call and
    ''' lists the references. A miss clears TextBox2 and shows N/A. Errors are swallowed, leaving
    ''' the labels as they were.
    ''' </summary>
    Private Sub SetMemberStatus()
        Try
            Dim strReference As String = FcnReferenceListFromCall(TextBox1.Text)
            If strReference <> "" Then
                GroupBox2.Text = TextBox1.Text & ":s Member Statistic"
                Label37.Text = strReference
            Else
                TextBox2.Text = ""


                GroupBox2.Text = "Member Statistic"
                Label37.Text = "N/A"
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The first tick runs the member-list check after the constructor has finished. Every tick
    ''' hides the status labels on the setup tab, and keeps the picker on UTC now while Real Time is
    ''' checked.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If blnDoOnes = True Then
            blnDoOnes = False
            SubChkMembersUpdated()

        End If
        If TabControl1.SelectedIndex = 1 Then
            ToolStripStatusLabel2.Visible = False
            ToolStripStatusLabel3.Visible = False
        Else
            ToolStripStatusLabel2.Visible = True
            ToolStripStatusLabel3.Visible = True
        End If


        If ChkRealTime.Checked Then DateTimePicker1.Value = DateTime.UtcNow
    End Sub

    Private Sub CboSent_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CboSent.KeyPress
        ' Only digits and Backspace reach the report combo; any other typed key is suppressed.
        If Char.IsDigit(e.KeyChar) = False And e.KeyChar <> vbBack Then

            e.Handled = True
        End If

    End Sub

    Private Sub CboRec_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CboRec.KeyPress
        If Char.IsDigit(e.KeyChar) = False And e.KeyChar <> vbBack Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal, e.g. AB'C becomes
    ''' AB''C.
    ''' </summary>
    Private Function FcnSqlText(strValue As String) As String
        Return Replace(strValue, "'", "''")
    End Function

    Private Sub SubSaveQso()
        ' The date goes into the SQL in SQLPvm's year-first form, whatever the regional settings.
        ' The trace line below records the Date's own text.
        Dim UTCTime As Date = CDate(FcnUTC(DateTimePicker1.Value))
        Dim strMode As String = CboMode.Text
        Dim strSnd As String = CboSent.Text
        Dim strRec As String = CboRec.Text
        Dim strBand As String = CboBand.Text
        ' Points come from the received message through FcnPoints and are stored with the row, and
        ' CountStatistic later sums them per category.
        Dim intPoints As Integer = FcnPoints(TextBox2.Text)
        Dim sqlcommand As String = ""
        LogTrace("UTC format " & UTCTime)
        ' A nonzero lngEditMode updates that Id, otherwise a new row is inserted. qBand and
        ' qPoints are written without quotes, so CboBand.Text must be numeric text for the
        ' statement to run.
        If lngEditMode > 0 Then
            sqlcommand = "update qsos set qDate='" & SQLPvm(UTCTime) & "',qCallsign='" & FcnSqlText(TextBox1.Text) &
                "',qLogKey='" & FcnSqlText(TextBox4.Text) & "',qBand=" & strBand & ",qMode='" & FcnSqlText(strMode) &
                "',qSent='" & FcnSqlText(strSnd) & "',qMsgOut='" & FcnSqlText(TextBox3.Text) & "',qReceived='" & FcnSqlText(strRec) &
                "',qMsgIn='" & FcnSqlText(TextBox2.Text) & "',qPoints=" & intPoints & " WHERE id=" & lngEditMode
        Else
            sqlcommand = "INSERT INTO qsos (qDate,qCallsign,qLogKey,qBand,qMode,qSent,qMsgOut,qReceived,qMsgIn,qPoints) VALUES ('" &
                SQLPvm(UTCTime) & "','" & FcnSqlText(TextBox1.Text) & "','" & FcnSqlText(TextBox4.Text) & "'," & strBand & ",'" & FcnSqlText(strMode) &
                "','" & FcnSqlText(strSnd) & "','" & FcnSqlText(TextBox3.Text) & "','" & FcnSqlText(strRec) & "','" & FcnSqlText(TextBox2.Text) &
                "'," & intPoints & ")"
        End If

        Try
            UpdateWithSQL(sqlcommand, False)
            If lngEditMode > 0 Then
                LogTrace("Edit Qso " & sqlcommand)

            Else
                LogTrace("Insert Qso " & sqlcommand)
            End If

            ' The next value is the current one plus one. For a new QSO it is stored as
            ' parLatestMsgOut, and SubRefreshAll then shows it padded: "007" gives 8, which is
            ' shown as "008".
            TextBox3.Text = Val(TextBox3.Text) + 1.ToString("00#")
            ' Edits leave the stored serial alone, so correcting an old QSO does not move the
            ' counter.
            If lngEditMode = 0 Then Parameters.parLatestMsgOut = Val(TextBox3.Text)

            SubRefreshAll()
            ' Edit mode ends only with a save that went through; after a failure the row stays in
            ' edit, so saving the corrected fields updates it.
            lngEditMode = 0
        Catch ex As Exception

            LogError(Err, "SQL = " & sqlcommand)
            ' This error number is shown as a duplicate QSO. The jump goes straight to the label,
            ' and Finally still runs.
            If Err.Number = -2147467259 Then
                MsgBox("Dublicate QSO", MsgBoxStyle.Critical, "Dupe")
                GoTo errorExit
            End If

            ' Any other failure shows its error number.
            MsgBox("Error in saving QSO" & Err.Number, MsgBoxStyle.Exclamation, "Error")
errorExit:
        Finally

            ' Runs on success and failure alike: Real Time is reset to whether the contest is
            ' running now.
            If FcnCheckContestTime() Then
                ChkRealTime.Checked = True
            Else
                ChkRealTime.Checked = False
            End If
        End Try

    End Sub
    ''' <summary>
    ''' A dupe is another row with the same callsign, mode and band. In edit mode the edited row's
    ''' own Id is excluded, so saving it back unchanged does not count as a dupe. Band is compared
    ''' unquoted, like in SubSaveQso.
    ''' </summary>
    Private Function FcnIsItDupe() As Boolean
        If lngEditMode > 0 Then
            Return FcnRecordsCount("SELECT * FROM qsos WHERE id<>" & lngEditMode & " AND qCallsign = '" & FcnSqlText(TextBox1.Text) & "' AND qMode = '" & FcnSqlText(CboMode.Text) & "' AND qBand = " & CboBand.Text) <> 0
        Else
            Return FcnRecordsCount("SELECT * FROM qsos WHERE qCallsign = '" & FcnSqlText(TextBox1.Text) & "' AND qMode = '" & FcnSqlText(CboMode.Text) & "' AND qBand = " & CboBand.Text) <> 0

        End If


    End Function

    ''' <summary>
    ''' Rebuilds the grid from qsos, newest first, through a fresh DataTable. Its columns are
    ''' created without a type and so hold strings, which means Points and Band sort as text in the
    ''' grid. The hidden Id column carries the key that the edit and delete handlers read back.
    ''' </summary>
    Private Sub ListGridViewing()

        Me.SuspendLayout()
        Dim tbl As DataTable = New DataTable
        Dim bmCol1 As DataColumn = New DataColumn("Id")
        Dim bmCol2 As DataColumn = New DataColumn("Callsign")
        Dim bmCol3 As DataColumn = New DataColumn("Date")
        Dim bmCol4 As DataColumn = New DataColumn("Band")
        Dim bmCol5 As DataColumn = New DataColumn("Mode")
        Dim bmCol6 As DataColumn = New DataColumn("Sent")
        Dim bmCol7 As DataColumn = New DataColumn("MsgOut")
        Dim bmCol8 As DataColumn = New DataColumn("Received")
        Dim bmCol9 As DataColumn = New DataColumn("MsgIn")
        Dim bmCol10 As DataColumn = New DataColumn("Points")

        tbl.Columns.Add(bmCol1)
        tbl.Columns.Add(bmCol2)
        tbl.Columns.Add(bmCol3)
        tbl.Columns.Add(bmCol4)
        tbl.Columns.Add(bmCol5)
        tbl.Columns.Add(bmCol6)
        tbl.Columns.Add(bmCol7)
        tbl.Columns.Add(bmCol8)
        tbl.Columns.Add(bmCol9)
        tbl.Columns.Add(bmCol10)


        Dim conn As IDbConnection = CreateConnection(strConnectCommand)
        Dim reader As OleDb.OleDbDataReader
        Dim strAddingSearch As String = ""
        ' With the filter box checked and a callsign typed, only calls containing that text are
        ' listed; e.g. "OH2" matches OH2ABC, because % matches any run of characters.
        If TextBox1.Text <> "" And CheckBox1.Checked = True Then

            strAddingSearch = " WHERE qCallsign LIKE '%" & FcnSqlText(TextBox1.Text) & "%' "

        End If


        conn.Open()
        reader = ExecuteReader("SELECT * FROM qsos " & strAddingSearch & " order by qDate Desc", conn)
        While reader.Read()
            Dim dr As DataRow = tbl.NewRow()
            dr("Id") = reader("Id")
            dr("Callsign") = GetValueOrDefault(Of String)(reader, "qCallsign")
            ' Stored dates pass through FcnUTC before display. CellDoubleClick reads this
            ' displayed value back into the picker.
            dr("Date") = FcnUTC(GetValueOrDefault(Of Date)(reader, "qDate"))
            dr("Band") = GetValueOrDefault(Of String)(reader, "qBand")
            dr("Mode") = GetValueOrDefault(Of String)(reader, "qMode")
            dr("Sent") = GetValueOrDefault(Of String)(reader, "qSent")
            dr("MsgOut") = GetValueOrDefault(Of String)(reader, "qMsgOut")
            dr("Received") = GetValueOrDefault(Of String)(reader, "qReceived")
            dr("MsgIn") = GetValueOrDefault(Of String)(reader, "qMsgIn")
            dr("Points") = GetValueOrDefault(Of Long)(reader, "qPoints")

            tbl.Rows.Add(dr)
        End While

        reader.Close()
        conn.Close()

        With DataGridView1
            .DataSource = tbl
            ' Id stays in the table but is hidden. CellMouseUp and CellDoubleClick read it by
            ' column name.
            .Columns("Id").Visible = False

            With .Columns("Callsign")
                .Width = 100
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                .DefaultCellStyle.Padding = New Padding(10, 0, 0, 0)
            End With
            With .Columns("Date")
                .Width = 110
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            With .Columns("Band")
                .Width = 70
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            With .Columns("Mode")
                .Width = 70
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            With .Columns("Sent")
                .Width = 70
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            With .Columns("MsgOut")
                .Width = 70
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            With .Columns("Received")
                .Width = 70
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            With .Columns("MsgIn")
                .Width = 70
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With

            With .Columns("Points")
                .Width = 70
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            End With

            ' Column 1 is Callsign (column 0 is Id), and it takes up whatever width the
            ' fixed-width columns leave.
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        End With
        strAddingSearch = ""

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Sets the default reports for the new mode and sends focus back to the callsign field for the
    ''' next entry.
    ''' </summary>
    Private Sub CboMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboMode.SelectedIndexChanged
        If CboMode.Text = "CW" Then
            CboSent.Text = "599"
            CboRec.Text = "599"
        Else
            CboSent.Text = "59"
            CboRec.Text = "59"
        End If
        TextBox1.Focus()
    End Sub

    Private Sub CboMode_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CboMode.KeyPress
        ' Swallowing every key means band and mode can only be changed by picking from the list.
        e.Handled = True
    End Sub
    Private Sub CboBand_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CboBand.KeyPress
        e.Handled = True
    End Sub

    Private Sub CloseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseToolStripMenuItem.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Lookups are skipped while a stored row is being edited, so loading it does not trigger
    ''' member lookups or reset its fields.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        If lngEditMode > 0 Then Exit Sub

        SetMemberStatus()
        ' A reference found by the lookup fills the message once, then str1stRef is cleared so
        ' TextBox1_LostFocus does not apply it again.
        If str1stRef <> "" Then
            TextBox2.Text = str1stRef
            str1stRef = ""

        End If

        If TextBox3.ReadOnly = False Then
            If Trim(TextBox3.Text) = "" Then
                TextBox3.Text = Parameters.parLatestMsgOut.ToString("00#")

            End If
        End If

        ' With the filter box checked, the grid narrows on every keystroke.
        If CheckBox1.Checked Then ListGridViewing()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SubWriteQso()
        ListGridViewing()
    End Sub
    ''' <summary>
    ''' With blnNoMessages True the missing-field prompts are skipped. The Enter key in TextBox1 uses
    ''' this so a half-filled line moves focus without a message box.
    ''' </summary>
    Private Sub SubWriteQso(Optional blnNoMessages As Boolean = False)
        ' The checks run in order: both fields empty, then message, then callsign. Each one stops
        ' at the first gap and focuses the field to fill.
        If TextBox2.Text = "" And TextBox1.Text = "" Then
            If blnNoMessages = False Then MsgBox("Callsign and Message needed", MsgBoxStyle.Exclamation, "Check Message")
            TextBox1.Focus()
            Exit Sub
        End If

        If TextBox2.Text = "" Then
            If blnNoMessages = False Then MsgBox("Message needed", MsgBoxStyle.Exclamation, "Check Message")
            TextBox2.Focus()
            Exit Sub
        End If

        If TextBox1.Text = "" Then
            If blnNoMessages = False Then MsgBox("Callsign needed", MsgBoxStyle.Exclamation, "Check Callsign")
            TextBox1.Focus()

            Exit Sub
        End If
        blnStay = True

        ' A dupe is only reported and never saved; focus returns to the callsign so it can be
        ' changed.
        If FcnIsItDupe() = True Then

            MsgBox("Duplicate QSO", MsgBoxStyle.Exclamation, "Duplicate")
            blnStay = False
            TextBox1.Focus()

        Else
            blnStay = False
            SubSaveQso()

        End If

    End Sub
    ''' <summary>
    ''' When leaving the callsign field, this applies any pending first reference to the message,
    ''' refills an emptied serial, and moves on to the message when a callsign was typed.
    ''' </summary>
    Private Sub TextBox1_LostFocus(sender As Object, e As EventArgs) Handles TextBox1.LostFocus
        If blnStay = True Then Exit Sub
        If str1stRef <> "" Then
            TextBox2.Text = str1stRef
            str1stRef = ""
        End If
        If TextBox3.ReadOnly = False Then
            If Trim(TextBox3.Text) = "" Then
                TextBox3.Text = Parameters.parLatestMsgOut.ToString("00#")
            End If
        End If

        If Len(TextBox1.Text) > 0 Then TextBox2.Focus()

    End Sub

    Private Sub WriteCabrilloLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WriteCabrilloLogToolStripMenuItem.Click
        SubWriteCabrillo(TextBox4.Text)

    End Sub

    ''' <summary>
    ''' Takes a backup before deleting every QSO. SubRefreshAll runs before the counter is reset, so
    ''' TextBox3 is set to "001" by hand when no member number is used. The next refresh lifts the
    ''' stored 0 to 1.
    ''' </summary>
    Private Sub EmptyLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EmptyLogToolStripMenuItem.Click
        Dim result As DialogResult

        result = MsgBox("Warning: Deleting all records from the 'qsos' table. Proceed?", MsgBoxStyle.YesNo + vbCritical, "Deleting All")

        If result = vbYes Then
            ' Käyttäjä päätti jatkaa, suorita tyhjennys
            SubMakeBackup(False)
            UpdateWithSQL("DELETE FROM qsos", False)
            SubRefreshAll()
            Parameters.parLatestMsgOut = 0
            If Trim(TextBox5.Text) = "" Then
                TextBox3.Text = "001"

            End If
            MsgBox("Records deleted successfully.", MsgBoxStyle.Information, "Ready")

        Else
            ' Käyttäjä perui tyhjennysoperaation
            MsgBox("Deletion operation canceled.", MsgBoxStyle.Information, "Canceled")
        End If
    End Sub

    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress
        ' Tab jumps to the save button only when a message exists. Enter saves only when a message
        ' exists, with prompts shown, then reloads the grid and returns to the callsign.
        Select Case e.KeyChar
            Case ControlChars.Tab
                If TextBox2.Text <> "" Then Button1.Focus()
            Case ControlChars.Cr
                Button1.Focus()
                If TextBox2.Text <> "" Then
                    SubWriteQso()
                    ListGridViewing()

                    TextBox1.Focus()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Builds an information box from the version, bitness, provider text and fixed contact lines,
    ''' then writes a trace.
    ''' </summary>
    Private Sub ToolStripStatusLabel1_Click(sender As Object, e As EventArgs) Handles ToolStripStatusLabel1.Click
        ' Tietoa ohjelmasta 
        Dim ohjelmaEmail As String = "info@navallogger.example"
        Dim ohjelmaWebsite As String = "https://www.navallogger.example/naval.html"
        Dim ohjelmaProvider As String = strProvider

        Dim ohjelmaVersio As String
        If Bln64bit = True Then
            ohjelmaVersio = My.Application.Info.Version.ToString() & vbTab & "64-bit version"
        Else
            ohjelmaVersio = My.Application.Info.Version.ToString() & vbTab & "32-bit version"
        End If

        Dim ohjelmaTieto As String = "The program is a gift from CALBETEC"

        ' Yhdistetään kaikki tiedot ja näytetään message koodilla

        Dim message As String = String.Format(
        "Version: {0}{1}" & vbCrLf &
        "Email: {2}{1}" & vbCrLf &
        "Website: {3}{1}" & vbCrLf &
        "{4}{1}" & vbCrLf &
        "{5}",
        ohjelmaVersio,
        vbCrLf,
        ohjelmaEmail,
        ohjelmaWebsite,
        ohjelmaProvider,
        ohjelmaTieto)

        MessageBox.Show(message, "Naval Contest Logger", MessageBoxButtons.OK, MessageBoxIcon.Information)

        WriteTrace()


    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        ' In the callsign field, Enter saves silently when a message is present and otherwise
        ' moves to the message field. Backspace also clears the message, so a message filled from
        ' the lookup is dropped when the call is corrected.
        Select Case e.KeyChar
            Case ControlChars.Tab
                Button1.Focus()
            Case ControlChars.Cr
                Button1.Focus()
                If TextBox2.Text <> "" Then

                    ' True skips the missing-field prompts, as SubWriteQso's summary describes.
                    SubWriteQso(True)
                    ListGridViewing()
                    TextBox1.Focus()
                Else
                    If TextBox2.Text = "" Then
                        TextBox2.Focus()
                    Else
                        Button1.Focus()
                    End If

                End If
            Case ControlChars.Back
                TextBox2.Text = ""
        End Select
    End Sub


    ''' <summary>
    ''' Validates a member number when the field is left. An unknown number is cleared and the class
    ''' is forced to F and locked, while a known one unlocks the class and sets class A. An empty
    ''' field also forces class F.
    ''' </summary>
    Private Sub TextBox5_LostFocus(sender As Object, e As EventArgs) Handles TextBox5.LostFocus
        If TextBox5.Text <> "" Then
            If FcnMemberMessage(TextBox5.Text) = False Then
                MsgBox("Member number not real", MsgBoxStyle.Exclamation, "Member Number Failure")
                ComboBox1.Text = "Class F = Non Naval Station"
                ComboBox1.Enabled = False
                TextBox5.Text = ""
                TextBox5.Focus()
            Else

                ComboBox1.Enabled = True
                ComboBox1.Text = "Class A =  Naval stations all band mixed mode (single op)"

            End If
        Else
            ComboBox1.Text = "Class F = Non Naval Station"
            ComboBox1.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Abandons the current entry: clears the fields, leaves edit mode, reloads the grid and
    ''' restores the default reports for the mode.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click


        blnStay = False
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox1.Focus()
        strMemberName = ""
        Label39.Text = ""


        lngEditMode = 0
        ListGridViewing()
        TextBox1.Focus()

        If CboMode.Text = "CW" Then
            CboSent.Text = "599"
            CboRec.Text = "599"
        Else
            CboSent.Text = "59"
            CboRec.Text = "59"
        End If

    End Sub

    Private Sub CreateBackupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CreateBackupToolStripMenuItem.Click
        SubMakeBackup(True)
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Me.SuspendLayout()
        ' The setup tab cannot be left until the own callsign is filled; the selection is pushed
        ' back to index 1.
        If TextBox4.Text = "" And TabControl1.SelectedIndex <> 1 Then

            TabControl1.SelectedIndex = 1
            MsgBox("Please enter your callsign before switching tabs.", MsgBoxStyle.Critical, "Callsign Needed")

        End If
        Me.ResumeLayout(True)
    End Sub

    ''' <summary>
    ''' Steps the message through the other references of the call when there is more than one. A
    ''' first message from FcnFirstMessage takes precedence. The Collection is 1-based, and the loop
    ''' goes from the last item down, taking the first item that differs from TextBox2 and removing
    ''' it. With {R1,R2,R3} and R1 shown, clicks give R3 then R2, leaving {R1}, after which nothing
    ''' changes.
    ''' </summary>
    Private Sub Label37_Click(sender As Object, e As EventArgs) Handles Label37.Click
        If colref.Count > 1 And TextBox2.Text <> "" Then
            Dim message As String
            ' The If with two operands turns a Nothing result into "".
            message = If(FcnFirstMessage(TextBox1.Text), "")
            If message = "" Then

                For i = colref.Count To 1 Step -1

                    If colref(i) <> TextBox2.Text Then

                        TextBox2.Text = colref(i)
                        colref.Remove(i)
                        Exit For
                    End If

                Next
            Else
                TextBox2.Text = message
            End If


        End If


    End Sub
    ''' <summary>
    ''' Returns every Reference of the members rows with this callsign, each followed by CRLF; e.g.
    ''' rows R1 and R2 give "R1\r\nR2\r\n". It also refills colref, sets str1stRef to the first
    ''' reference (or the first message when FcnFirstMessage returns one) and shows the first member
    ''' name. Calls shorter than 3 characters return "" before colref is replaced, and any error
    ''' returns "".
    ''' </summary>
    Function FcnReferenceListFromCall(strCallsign As String) As String


        Try


            If Trim(strCallsign) = "" Or Len(strCallsign) < 3 Then Return ""
            colref = Nothing
            colref = New Collection
            str1stRef = ""
            strMemberName = ""
            Dim strReference As String = ""
            Dim reader As OleDb.OleDbDataReader

            Dim conn As IDbConnection = CreateConnection(strConnectCommand)
            conn.Open()
            reader = ExecuteReader("SELECT * FROM members where Callsign='" & FcnSqlText(strCallsign) & "'", conn)

            While reader.Read()

                strReference = strReference & GetValueOrDefault(Of String)(reader, "Reference")
                If str1stRef = "" Then str1stRef = strReference
                strReference = strReference & vbCrLf
                colref.Add(GetValueOrDefault(Of String)(reader, "Reference"))
                If strMemberName = "" Then strMemberName = If(GetValueOrDefault(Of String)(reader, "Name"), "")

            End While

            reader.Close()
            conn.Close()
            If str1stRef <> "" Then
                Dim message As String
                message = FcnFirstMessage(strCallsign)

                If message <> "" Then str1stRef = message
            End If
            If strMemberName <> "" Then
                Label39.Text = "Name found: " & strMemberName
            Else
                Label39.Text = ""
            End If

            Return strReference

        Catch ex As Exception

            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Opens the folder of the running executable in Explorer, which may differ from strAppFolder.
    ''' </summary>
    Private Sub OpenFolderToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles OpenFolderToolStripMenuItem1.Click
        Dim programPath As String = Application.ExecutablePath
        Dim programFolder As String = System.IO.Path.GetDirectoryName(programPath)

        ' Avaa ohjelman kansion Windows Explorerissa
        System.Diagnostics.Process.Start("explorer.exe", programFolder)


    End Sub

    Private Sub UpdateMemberlistToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdateMemberlistToolStripMenuItem.Click


        ' The program name sent with the update includes the own callsign from the setup tab.
        strProgamName = "Naval Logger " & TextBox4.Text

        SubUpdateMemberlist()

    End Sub

    Private Sub CopyQsoTableToClipboardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyQsoTableToClipboardToolStripMenuItem.Click

        ' Selects all rows to copy the whole grid. An empty grid has no cells and only resets
        ' MultiSelect. Afterwards the grid is left in full-row selection with row 0 selected,
        ' which exists whenever cells were copied.
        With DataGridView1

            .MultiSelect = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .SelectAll()

            If .SelectedCells.Count > 0 Then
                Clipboard.SetDataObject(.GetClipboardContent())
                .ClearSelection() ' Deselect all rows.
                .MultiSelect = False

                ' Select the first row again.
                .Rows(0).Selected = True

                MessageBox.Show("Table copied to Clipboard")


            Else
                .MultiSelect = False


            End If

        End With
    End Sub

    Private Sub WriteADIFFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WriteADIFFileToolStripMenuItem.Click
        SubWriteADIF(TextBox4.Text)
    End Sub

    Private Sub TextBox5_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox5.KeyPress
        ' Spaces cannot be typed into the member number.
        If e.KeyChar = " "c Then

            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces the current log with an imported file: lType 0 means Cabrillo, any other value
    ''' means ADIF. After a file is chosen, a backup is made, all QSOs are deleted, the file is
    ''' read, and the serial continues from the largest MsgOut plus one. Cancelling the dialog
    ''' changes nothing.
    ''' </summary>
    Public Sub SubChangeLog(lType As Integer)
        Dim openFileDialog As New OpenFileDialog()
        openFileDialog.InitialDirectory = strAppFolder ' Aseta haluttu alkuhakemisto

        If lType = 0 Then
            openFileDialog.Filter = "Cabrillo logs (*.cbr)|*.cbr|All files (*.*)|*.*" ' Suodata tiedostot
        Else
            openFileDialog.Filter = "ADIF logs (*.adi)|*.adi|All files (*.*)|*.*" ' Suodata tiedostot
        End If

        If openFileDialog.ShowDialog() = DialogResult.OK Then

            Dim selectedFilePath As String = openFileDialog.FileName
            SubMakeBackup(False)
            UpdateWithSQL("DELETE FROM qsos", False)

            If lType = 0 Then
                SubReadCabrilloToLoggerX(selectedFilePath)
            Else
                SubReadAdifToLogger(selectedFilePath)
            End If

            Parameters.parLatestMsgOut = FcnFindBiggerstMsgOut() + 1
            SubRefreshAll()


        End If
    End Sub

    Private Sub OpenNewCabrilloLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenNewCabrilloLogToolStripMenuItem.Click
        SubChangeLog(0)

    End Sub
    ''' <summary>
    ''' Reads a Cabrillo file into a ClsStation and copies its header fields into the setup tab.
    ''' They reach Parameters only when Button2 is pressed.
    ''' </summary>
    Private Sub SubReadCabrilloToLoggerX(strFilename As String)

        Cursor.Current = Cursors.WaitCursor
        Dim clsStat = New ClsStation

        SubReadCabrilloToLogger(clsStat, strFilename)

        TextBox4.Text = clsStat.lCallsign
        TextBox5.Text = clsStat.lReference
        TextBox6.Text = clsStat.lName
        TextBox7.Text = clsStat.lAddress
        TextBox8.Text = clsStat.lOperators
        TextBox9.Text = clsStat.lEmail

        ComboBox1.Text = fcnClassInfo(clsStat.lClass)
        clsStat = Nothing
        Cursor.Current = Cursors.Default

    End Sub


    ''' <summary>
    ''' The file filter matches the type of the database in use, so only a file of the same kind can
    ''' be chosen.
    ''' </summary>
    Private Sub RestoreBackupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RestoreBackupToolStripMenuItem.Click

        Dim openFileDialog As New OpenFileDialog()
        If strDatabase = "Naval Logger.mdb" Then
            openFileDialog.Filter = "Access-databases (*.mdb)|*.mdb"

        Else
            openFileDialog.Filter = "Access-databases (*.accdb)|*.accdb"

        End If
        If openFileDialog.ShowDialog() = DialogResult.OK Then
            ' Valittu vara-tiedosto
            Dim selectedBackupFilePath As String = openFileDialog.FileName

            ' Nykyinen tietokantatiedoston polku
            Dim currentDatabaseFilePath As String = strAppFolder & strDatabase


            ' The full paths are compared without regard to case, as Windows names files.
            If String.Equals(Path.GetFullPath(selectedBackupFilePath), Path.GetFullPath(currentDatabaseFilePath), StringComparison.OrdinalIgnoreCase) Then
                MessageBox.Show("You can't restore the database over itself.", "Fail")
                Return
            End If

            Try
                ' The backup is copied over the database file, so the database stays as it was
                ' if the copy fails; then the backup is taken away from where it was chosen,
                ' leaving it only as the live database.
                File.Copy(selectedBackupFilePath, currentDatabaseFilePath, True)
                File.Delete(selectedBackupFilePath)

                ' The grid and score are reloaded from the restored file.
                SubRefreshAll()
                MessageBox.Show("Database restored succesfully.", "Ready")
            Catch ex As Exception
                MessageBox.Show("Restoring failed: " & ex.Message, "Fail")
            End Try
        End If


    End Sub

    Private Sub OpenADIFLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenADIFLogToolStripMenuItem.Click
        SubChangeLog(1)
    End Sub

    Private Sub HelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuItem.Click
        Dim url As String = "https://www.navallogger.example/navalloggerinstructions.htm"

        ' Opens the instructions page with the shell's default handler.
        System.Diagnostics.Process.Start(url)
    End Sub

    ''' <summary>
    ''' Asks for a member-list update when the local update date in preferences is older than
    ''' MembersUpdatedOnServer, or when no members are loaded. No is the default button. Errors are
    ''' logged with the method name.
    ''' </summary>
    Private Sub SubChkMembersUpdated()
        Dim sqlCommand As String = "Select membersupdated From preferences"
        Try

            If FcnGetValue(Of Date)(sqlCommand) < MembersUpdatedOnServer Or Members.Count = 0 Then

                Dim result = MsgBox("Memberlist needs updating!", vbInformation + vbYesNo + vbDefaultButton2, "Update Memberlist")

                If result = vbYes Then
                    SubUpdateMemberlist()

                End If

            End If
        Catch ex As Exception
            Dim currentMethodName As String = System.Reflection.MethodInfo.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & currentMethodName & ": " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Reads the member list through ClsMembers, then rebuilds Members from ClsAccesMembers so the
    ''' form uses the fresh data. The success message is shown once both reads return.
    ''' </summary>
    Private Sub SubUpdateMemberlist()

        Cursor.Current = Cursors.WaitCursor
        Dim clsMembers As New ClsMembers
        clsMembers.SubReadMembers()
        Members = Nothing : Members = New ClsAccesMembers : Members.SubReadMembers()

        MsgBox("Updated successfull!" & vbLf, MsgBoxStyle.Information, "Update")

        Cursor.Current = Cursors.Default

    End Sub

    Private Sub DataGridView1_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseUp

        Try


            ' Käyttäjä valitsi rivin, tietojen noutaminen
            Dim selectedRow As DataGridViewRow = DataGridView1.Rows(e.RowIndex)
            ' Noutamassa halutut kentät 
            Dim strCallsign As String = selectedRow.Cells("Callsign").Value
            ' Tallennetaan valitun rivin indeksi muuttujaan
            selectedRowIndex = e.RowIndex

            If selectedRowIndex < 0 Then Exit Sub

            ' The hidden Id column is the qsos primary key that edit and delete use. Only the right
            ' button (delete) takes it; a left click leaves edit mode as it was.
            If e.Button = System.Windows.Forms.MouseButtons.Right Then lngEditMode = selectedRow.Cells("Id").Value
            ' A left click passes through without action. A right click asks before deleting that
            ' row, backs up first, and then clears edit mode, so a row loaded for editing is no
            ' longer being edited afterwards.
            If lngEditMode > 0 Then
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Right

                        Dim result As DialogResult

                        result = MsgBox("Warning: Deleting this " & strCallsign & " qso from the 'qsos' table. Proceed?", MsgBoxStyle.YesNo + vbQuestion, "Deleting Qso")

                        If result = vbYes Then
                            ' Käyttäjä päätti jatkaa, suorita tyhjennys
                            SubMakeBackup(False)
                            UpdateWithSQL("DELETE FROM qsos where id=" & lngEditMode, False)
                            MsgBox("Record deleted successfully.", MsgBoxStyle.Information, "Ready")
                        Else

                            ' Käyttäjä perui tyhjennysoperaation
                            MsgBox("Deletion operation canceled.", MsgBoxStyle.Information, "Canceled")

                        End If

                        lngEditMode = 0
                        SubRefreshAll()

                End Select


            End If

        Catch ex As Exception

            LogError(Err, "Error: " & ex.Message & " " & ex.StackTrace)

        End Try

    End Sub

    ''' <summary>
    ''' Loads a grid row into the entry fields and sets lngEditMode to its Id, so the next save
    ''' updates that row.
    ''' </summary>
    Private Sub DataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick

        ' A double-click on the column header gives row index -1.
        If e.RowIndex < 0 Then Exit Sub
        ' Käyttäjä valitsi rivin, tietojen noutaminen
        Dim selectedRow As DataGridViewRow = DataGridView1.Rows(e.RowIndex)

        lngEditMode = selectedRow.Cells("Id").Value
        If lngEditMode > 0 Then
            ' Real Time is switched off so Timer1 does not overwrite the loaded date with the
            ' current time.
            ChkRealTime.Checked = False
            DateTimePicker1.Value = selectedRow.Cells("Date").Value
            CboMode.Text = selectedRow.Cells("Mode").Value
            CboBand.Text = selectedRow.Cells("Band").Value
            CboSent.Text = selectedRow.Cells("Sent").Value
            CboRec.Text = selectedRow.Cells("Received").Value
            TextBox1.Text = selectedRow.Cells("Callsign").Value
            TextBox2.Text = selectedRow.Cells("MsgIn").Value
            TextBox3.Text = selectedRow.Cells("MsgOut").Value

            ' As in SubRefreshAll, a member number replaces the stored outgoing message and locks
            ' the field.
            If Trim(TextBox5.Text) <> "" Then
                TextBox3.Text = TextBox5.Text
                TextBox3.ReadOnly = True
            Else
                TextBox3.ReadOnly = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies every setup field and the current band and mode into Parameters, then stores them.
    ''' Class is stored as the full combo text, which fcnClassInfo later passes through unchanged.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Parameters.parCallsign = TextBox4.Text
        Parameters.parMemberNro = TextBox5.Text
        Parameters.parName = TextBox6.Text
        Parameters.parAddress = TextBox7.Text
        Parameters.parOperators = TextBox8.Text
        Parameters.parEmail = TextBox9.Text
        Parameters.parClass = ComboBox1.Text
        Parameters.parSingleClub = RadioButton1.Checked
        Parameters.parBand = CboBand.Text
        Parameters.parMode = CboMode.Text

        ' Makes sure one of the two radio buttons ends up checked.
        If RadioButton1.Checked = False Then RadioButton2.Checked = True
        SubSaveParametersFromLogger()
    End Sub

    ''' <summary>
    ''' Expands a class letter to its display text, e.g. "B" gives the single-band text. Any other
    ''' input, such as a full class text already stored, is returned unchanged.
    ''' </summary>
    Private Function fcnClassInfo(strLetter As String) As String

        Select Case strLetter
            Case "A"
                Return "Class A =  Naval stations all band mixed mode (single op)"
            Case "B"
                Return "Class B =  Naval stations single band mixed mode (single op)"
            Case "C"
                Return "Class C =  Naval stations all band single mode (single op)"
            Case "D"
                Return "Class D =  All bands/modes SWL"
            Case "E"
                Return "Class E =  Naval stations all band mixed mode (multi op)"
            Case "F"
                Return "Class F =  Non Naval Station"
            Case Else
                Return strLetter
        End Select
    End Function


    Private Sub CboBand_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboBand.SelectedIndexChanged
        TextBox1.Focus()
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ListGridViewing()
    End Sub

    ''' <summary>
    ''' Win32 calls. SendMessage carries EM_SETMARGINS to an edit window, and with EC_LEFTMARGIN the
    ''' low word of lParam sets the left margin in pixels.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hwndParent As IntPtr, ByVal hwndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr

    Const EM_SETMARGINS As Integer = &HD3
    Const EC_LEFTMARGIN As Integer = &H1

    ''' <summary>
    ''' Sends the margin message to the combo box's own window handle.
    ''' </summary>
    Private Sub SetComboBoxMargin(ByVal cb As ComboBox, ByVal marginPx As Integer)
        SendMessage(cb.Handle, EM_SETMARGINS, EC_LEFTMARGIN, marginPx)
    End Sub

    Private Sub FrmLogo_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Needs a valid e-mail address first. When FcnCheckAllowTest passes, the log is sent without
    ''' the time check; otherwise every QSO time must fall inside the contest before SendOwnLog(0)
    ''' runs.
    ''' </summary>
    Private Sub ContestLogToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ContestLogToolStripMenuItem1.Click


        If IsItValidEmailAddress(Parameters.parEmail) = False Then
            MsgBox("Verify your email address in the parameters", MsgBoxStyle.Critical, "Missing E-Mail address")
            Exit Sub

        End If

        If FcnCheckAllowTest() Then
            SendOwnLog(0)
            Exit Sub
        Else
            If FcnCheckQsosDateTimes() Then
                SendOwnLog(0)
            Else
                MsgBox("Some Qsos times outside of Contest, Check Your Qsos", MsgBoxStyle.Critical, "Check again")

            End If

        End If

    End Sub

    ''' <summary>
    ''' Uses the same checks as the contest-log item, but sends with 1. Both accepted paths set that
    ''' value, and a failed time check returns before sending.
    ''' </summary>
    Private Sub ForCheckLogOnlyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ForCheckLogOnlyToolStripMenuItem.Click
        Dim intCheckLog As Integer

        If IsItValidEmailAddress(Parameters.parEmail) = False Then
            MsgBox("Verify your email address in the parameters", MsgBoxStyle.Critical, "Missing E-Mail address")
            Exit Sub

        End If


        If FcnCheckAllowTest() Then
            intCheckLog = 1
        Else
            If FcnCheckQsosDateTimes() Then

                intCheckLog = 1
            Else

                MsgBox("Some Qsos times outside of Contest, Check Your Qsos", MsgBoxStyle.Critical, "Check again")

                Exit Sub
            End If
        End If

        SendOwnLog(intCheckLog)

    End Sub

    Private Sub ShowAllMultiplayersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowAllMultiplayersToolStripMenuItem.Click
        ' Shows the multiplier list modally; the logger waits until it is closed.
        FrmMultiplayers.ShowDialog()

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click

    End Sub
End Class

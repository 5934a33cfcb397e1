' Serves as the main logging window for the naval contest: the constructor makes sure the local
' Access database and its tables exist, then loads stored parameters, the QSO grid, the statistics
' and the member list, and decides which online menu items are visible or enabled. A contact is
' entered on the logging tab and saved through Button1 → SubWriteQso (validation) → FcnIsItDupe →
' SubSaveQso, which issues one INSERT, or an UPDATE when lngEditMode holds a row id. After a
' successful save, SubRefreshAll reloads the grid and totals and clears the entry fields. The
' Cabrillo menu exports every stored QSO to a file. Closing the form stores the current band and
' mode.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.IO

Partial Public Class FrmLogo
    Inherits Form

    ''' <summary>
    ''' Set once in the constructor; SubRefreshAll reads it on every refresh to show or hide the two
    ''' online menu items.
    ''' </summary>
    Dim IsSQLServerLive As Boolean = False
    ''' <summary>
    ''' Holds the id of the qsos row being edited; zero means new entries are being logged. While it
    ''' is above zero, SubSaveQso updates that row, FcnIsItDupe leaves that row out of its count,
    ''' and TextBox1_TextChanged does nothing. It is reset to 0 only after a successful save.
    ''' </summary>
    Dim lngEditMode As Long = 0
    Public Bln64bit As Boolean = False
    Dim blnLoaded As Boolean = False
    ''' <summary>
    ''' Lets the first Timer1 tick call SubChkMembersUpdated once; it is cleared before the call, so
    ''' later ticks skip it.
    ''' </summary>
    Dim blnDoOnes As Boolean = True

    ''' <summary>
    ''' The order here matters: the folder and file names are set before any path is built, and the
    ''' database exists before anything reads it. SetParameters runs before SubRefreshAll, so the
    ''' mode it restores decides the default reports. An exception logs the error and skips the
    ''' remaining steps in the Try, but ChkStyle and the timer still start.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        Try
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            If Strings.Right(strAppFolder, 1) <> "\" AndAlso Strings.Right(strAppFolder, 1) <> Path.DirectorySeparatorChar Then strAppFolder = strAppFolder & "\" 'Directory check

            ' strAppFolder now ends in a backslash, so a folder of "C:\Logs" combined with this
            ' name gives "C:\Logs\Naval Logger SWL.mdb".
            strDatabase = "Naval Logger SWL.mdb"
            ' Set the log file and ini file name
            strLogfile = "Naval Logger SWL.log"
            ' Set provider:
            strProvider = "Provider=Microsoft.Jet.OLEDB.4.0;"
            strProgamName = "Naval Logger"
            strIniFile = "Naval Logger SWL.ini"

            strConnectCommand = ""

            ' With the connection command empty, a connection string for the local file is built
            ' from the provider, the folder and the database name.
            If strConnectCommand = "" Then

                'Change connectionstring to use local file
                strConnectCommand = strProvider & "Data Source=" & strAppFolder & strDatabase

                ' Tables are built only when this call reports that it created a new file; an
                ' existing database is used as it is.
                If CreateNewAccessDatabase(strAppFolder & strDatabase, strProvider, False) Then 'Create new database if not exist

                    'Create Database tables
                    subCreateNavalLoggerDatabaseSWL()
                    ' Wait for completion
                    Do Until blnDatabaseCreated = True
                        ' The loop has no time limit; it ends only when blnDatabaseCreated becomes
                        ' True. DoEvents keeps the window pumping messages, and Sleep(10) keeps
                        ' the poll from spinning the CPU.
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(10)
                    Loop

                End If

                ' If the file still does not exist at this point, the message is shown and End
                ' stops the whole application at once.
                If My.Computer.FileSystem.FileExists(strAppFolder & strDatabase) = False Then
                    MsgBox("Database " & strDatabase & " Not found", vbExclamation, "Database Failed")
                    End
                End If

            Else

            End If
            blnNoLogwriting = True
            blnNoLogwriting = False
            SubCreateLogIfnot()

            ' The server check is made only once; SubRefreshAll reuses the stored result.
            IsSQLServerLive = FcnIsSQLServerLive()
            If IsSQLServerLive = False Then
                UpdateMemberlistToolStripMenuItem.Visible = False
                SendLogDirectAsELogToolStripMenuItem.Visible = False
            Else
                SendLogDirectAsELogToolStripMenuItem.Enabled = True
            End If

            ' Contest parameters are read first, then SetParameters fills the controls, then
            ' SubRefreshAll builds the grid and totals and sets the default reports from the mode
            ' just restored.
            SubReadContestParameters()
            SetParameters()
            SubRefreshAll()

            ' The member list object is replaced by a fresh instance and read again.
            Members = Nothing : Members = New ClsAccesMembers : Members.SubReadMembers()

            ' Without the station's own callsign, the form opens on the parameters tab instead of
            ' the logging tab.
            If TextBox4.Text = "" Then
                TabControl1.SelectedIndex = 1
            Else
                TabControl1.SelectedIndex = 0
            End If

            If FcnDeadlineOver() = True Then
                SendLogDirectAsELogToolStripMenuItem.Enabled = False
            End If

            If Not AllowELogs Then
                SendLogDirectAsELogToolStripMenuItem.Enabled = False
            Else
                SendLogDirectAsELogToolStripMenuItem.Enabled = Not FcnDeadlineOver()
            End If

            ' When ChkRealTime is checked, each Timer1 tick sets the picker to the current UTC
            ' time. SubSaveQso re-applies this same rule after every save attempt.
            If FcnCheckContestTime() Then
                ChkRealTime.Checked = True
            Else
                ChkRealTime.Checked = False
            End If

            DoubleBuffered = True
            Me.Text = "Naval Contest Logger SWL " & My.Application.Info.Version.ToString

        Catch ex As Exception
            ' Err() carries the current error number and text into the log.
            LogError(Err(), "Loading program")
        End Try

        ChkStyle()

        ' The timer starts last, so the first tick, with its member update check, runs only after
        ' the form is built.
        Timer1.Enabled = True
        blnLoaded = True

    End Sub

    ''' <summary>
    ''' Stores the last band and mode with Parameters; SetParameters puts them back into the combos.
    ''' </summary>
    Private Sub FrmLogo_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Parameters.parMode = CboMode.Text
        Parameters.parBand = CboBand.Text
        ' The combo texts are copied into Parameters before the save, so the stored values are the
        ' ones on screen at closing.
        SubSaveParametersFromLogger()

    End Sub

    ''' <summary>
    ''' TextBox4 holds the station's own callsign. The constructor, the Cabrillo menu and every
    ''' saved QSO (as qLogKey) read it from there rather than from Parameters.
    ''' </summary>
    Private Sub SetParameters()

        SubReadParametersToLogger()

        TextBox4.Text = Parameters.parCallsign
        TextBox5.Text = Parameters.parMemberNro
        TextBox6.Text = Parameters.parName
        TextBox7.Text = Parameters.parAddress
        TextBox9.Text = Parameters.parEmail

        CboBand.Text = Parameters.parBand
        CboMode.Text = Parameters.parMode
    End Sub

    Private Sub ChkStyle()

        ' The picker starts at the current UTC time, whether or not real-time mode is on.
        DateTimePicker1.Value = DateTime.UtcNow

        TabControl1.TabPages(0).BackColor = Color.Transparent
        TabControl1.TabPages(1).BackColor = Color.Transparent

        TabControl1.Location = New Point(3, 27)

        ChkRealTime.Font = FONTHeaderFont

        SubModifyLabels(Me)

    End Sub

    Private Sub SubModifyLabels(parentControl As Control)
        For Each childControl As Control In parentControl.Controls
            Select Case parentControl.Name
                Case "GroupBox2"
                Case Else
            End Select

            SubModifyLabels(childControl)
        Next
    End Sub

    ''' <summary>
    ''' Shows the connection string and its provider part when the database cannot be reached. The
    ''' string must contain "Provider=" followed later by a ';'. Otherwise an index of -1 reaches
    ''' IndexOf or Substring and the call throws.
    ''' </summary>
    Private Sub DataBaseFailure()

        ' Get the connection string from the existing connection
        Dim connectionString As String = strConnectCommand

        ' Find the "Provider" part in the connection string
        Dim providerIndex As Integer = connectionString.IndexOf("Provider=")
        Dim endIndex As Integer = connectionString.IndexOf(";", providerIndex)
        ' The provider is the text from "Provider=" up to, but not including, the next ';'. For
        ' the provider set in the constructor, this is the whole strProvider value without its
        ' semicolon.
        Dim providerPart As String = connectionString.Substring(providerIndex, endIndex - providerIndex)

        Dim AppVersion As String = My.Application.Info.Version.ToString

        ' Display the message box
        Dim yla As String = "Create And use zalsalio.ini To correct ConnectionString"
        ' {1} is vbCrLf, and each part is also followed by a literal vbCrLf, so a blank line
        ' separates the version, the connection string, the provider and the hint.
        Dim message As String = String.Format("Version: {0}{1}" & vbCrLf & "Connectiostring: {2}{1}" & vbCrLf & "{3}{1}" & vbCrLf & "{4}",
                                      AppVersion, vbCrLf, connectionString, providerPart, yla)

        MessageBox.Show(message, "Database connection failure", MessageBoxButtons.OK, MessageBoxIcon.Information)

        WriteTrace()

    End Sub

    ''' <summary>
    ''' Total points are the one-point QSOs plus ten times the ten-point QSOs, and the score is
    ''' those points multiplied by the multipliers. For example, 25 one-point and 3 ten-point QSOs
    ''' give 55 points; with 4 multipliers the score is 220.
    ''' </summary>
    Private Sub CountStatistic()

        lngTotalQsos = FcnTotalQsos1()
        lng1points = CountOnePointQsos()
        lng10points = CountTenPointQsos()
        lngTotalPoints = lng1points + (10 * lng10points)
        Dim lngMultis As Integer = FcnCountSWLMultiplayers()

        ' A zero count shows as an empty label rather than "0". The "#,##0" format adds thousands
        ' separators.
        Label23.Text = If(lngTotalQsos = 0, "", lngTotalQsos.ToString("#,##0"))
        Label24.Text = If(lng1points = 0, "", lng1points.ToString("#,##0"))
        Label25.Text = If(lng10points = 0, "", lng10points.ToString("#,##0"))
        Label26.Text = If(lngTotalPoints = 0, "", lngTotalPoints.ToString("#,##0"))
        Label27.Text = If(lngMultis = 0, "", lngMultis.ToString("##0"))
        ' Math.Max keeps the score from dropping to zero when there are points but no multipliers
        ' yet: 55 points and 0 multipliers show 55.
        Label22.Text = If(lngTotalPoints = 0, "", (lngTotalPoints * Math.Max(lngMultis, 1)).ToString("#,##0"))


    End Sub

    ''' <summary>
    ''' The grid is rebuilt before TextBox1 is cleared. With CheckBox1 checked, the filter therefore
    ''' still uses the callsign just entered. Clearing TextBox1 then raises TextChanged, which
    ''' rebuilds the grid again unless lngEditMode is still above zero.
    ''' </summary>
    Private Sub SubRefreshAll()
        ' Layout is suspended so the grid, labels and fields are redrawn once, after all of them
        ' have changed.
        Me.SuspendLayout()
        ListGridViewing()
        CountStatistic()

        '' If offline disable function that do not work
        If IsSQLServerLive = True Then
            UpdateMemberlistToolStripMenuItem.Visible = True
            SendLogDirectAsELogToolStripMenuItem.Visible = True
        Else
            UpdateMemberlistToolStripMenuItem.Visible = False
            SendLogDirectAsELogToolStripMenuItem.Visible = False
        End If

        TextBox1.Text = "" : TextBox10.Text = ""
        TextBox2.Text = "" : TextBox3.Text = ""
        TextBox1.Focus()

        ' This is the same report rule as CboMode_SelectedIndexChanged: CW gets "599" and any
        ' other mode gets "59".
        If CboMode.Text = "CW" Then
            CboSent.Text = "599" : CboRec.Text = "599"
        Else
            CboSent.Text = "59" : CboRec.Text = "59"
        End If
        Me.ResumeLayout()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' This step runs on the first tick only.
        If blnDoOnes Then
            blnDoOnes = False
            SubChkMembersUpdated()
        End If

        ' Tab index 1 is the parameters tab; the two status labels show only while another tab is
        ' selected.
        If TabControl1.SelectedIndex = 1 Then
            ToolStripStatusLabel2.Visible = False
            ToolStripStatusLabel3.Visible = False
        Else
            ToolStripStatusLabel2.Visible = True
            ToolStripStatusLabel3.Visible = True
        End If

        ' In real-time mode the picker follows the current UTC time on every tick, so any time
        ' typed into it is replaced at the next tick.
        If ChkRealTime.Checked Then
            DateTimePicker1.Value = DateTime.UtcNow
        End If

    End Sub

    Private Sub CboSent_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CboSent.KeyPress

        ' Only typed digits and backspace reach the combo. Text set from code, such as "599", is
        ' not filtered.
        If Char.IsDigit(e.KeyChar) = False And e.KeyChar <> vbBack Then
            e.Handled = True
        End If

    End Sub

    Private Sub CboRec_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CboRec.KeyPress
        If Char.IsDigit(e.KeyChar) = False And e.KeyChar <> vbBack Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal; for example,
    ''' O'NEIL becomes O''NEIL. Null or empty input is returned unchanged, and concatenating Nothing
    ''' in VB yields an empty string.
    ''' </summary>
    Private Function FcnSqlText(ByVal strValue As String) As String
        If String.IsNullOrEmpty(strValue) Then Return strValue
        Return strValue.Replace("'", "''")
    End Function

    Private Sub SubSaveQso()
        ' The picker value goes through FcnUTC, the same conversion ListGridViewing applies when
        ' it shows stored dates.
        Dim utcDateTime As DateTime = FcnUTC(DateTimePicker1.Value)

        Dim strMode As String = CboMode.Text
        Dim strRSTSent As String = CboSent.Text
        Dim strRSTRec As String = CboRec.Text
        Dim strBand As String = CboBand.Text
        ' The band is put into the SQL without quotes, so CboBand.Text must be a bare number. Any
        ' other text makes the statement fail, and the failure is reported through the Case Else
        ' branch below.
        Dim iPoints As Integer = FcnPointsSWL(TextBox2.Text, TextBox3.Text)
        Dim strSQL As String = ""

        ' Whatever FcnPointsSWL returned, points become 0 when the first message is blank or
        ' whitespace, or the second message is empty.
        If Trim(TextBox2.Text) = "" Or TextBox3.Text = "" Then iPoints = 0

        ' The date goes into the SQL in SQLPvm's year-first form, whatever the regional settings.
        LogTrace("UTC format " & utcDateTime)

        ' Both statements write the same eleven columns; TextBox4, the own callsign, is stored as
        ' qLogKey.
        If lngEditMode > 0 Then
            strSQL = ("update qsos set " &
                        "qDate='" & SQLPvm(utcDateTime) &
                        "',qLogKey='" & FcnSqlText(TextBox4.Text) &
                        "',qCallsign1='" & FcnSqlText(TextBox1.Text) &
                        "',qCallsign2='" & FcnSqlText(TextBox10.Text) &
                        "',qBand=" & strBand &
                        ",qMode='" & FcnSqlText(strMode) &
                        "',qReport1='" & FcnSqlText(strRSTSent) &
                        "',qMsg1='" & FcnSqlText(TextBox2.Text) &
                        "',qReport2='" & FcnSqlText(strRSTRec) &
                        "',qMsg2='" & FcnSqlText(TextBox3.Text) &
                        "',qPoints=" & iPoints &
                        " WHERE id=" & lngEditMode)
        Else
            strSQL = ("INSERT INTO qsos (" &
                       "qDate," &
                       "qLogKey," &
                       "qCallsign1," &
                       "qCallsign2," &
                       "qBand," &
                       "qMode," &
                       "qReport1," &
                       "qMsg1," &
                       "qReport2," &
                       "qMsg2," &
                       "qPoints" &
                       ") VALUES (" &
                       "'" & SQLPvm(utcDateTime) & "'," &
                       "'" & FcnSqlText(TextBox4.Text) & "'," &
                       "'" & FcnSqlText(TextBox1.Text) & "'," &
                       "'" & FcnSqlText(TextBox10.Text) & "'," &
                       "" & strBand & "," &
                       "'" & FcnSqlText(strMode) & "'," &
                       "'" & FcnSqlText(strRSTSent) & "'," &
                       "'" & FcnSqlText(TextBox2.Text) & "'," &
                       "'" & FcnSqlText(strRSTRec) & "'," &
                       "'" & FcnSqlText(TextBox3.Text) & "'," &
                       "" & iPoints & "" &
                       ")")
        End If
        Try

            UpdateWithSQL(strSQL, False)

            FcnCountSWLMultiplayers()

            If lngEditMode > 0 Then
                LogTrace("Edit Qso " & strSQL)
            Else
                LogTrace("Insert Qso " & strSQL)
            End If

            ' Fields are cleared and edit mode ends only after a successful save; on failure the
            ' entry stays on screen, still in edit, for correction.
            SubRefreshAll()
            ' Edit mode is cleared only after SubRefreshAll. While the refresh empties TextBox1,
            ' TextChanged still sees lngEditMode above zero and returns early, so no member lookup
            ' or extra grid rebuild happens for that clear.
            lngEditMode = 0

        Catch ex As Exception
            Select Case Err().Number
                ' -2147467259 is 0x80004005. A save failing with this number is shown as a
                ' duplicate; every failure is logged with the full SQL.
                Case -2147467259

                    LogError(Err(), "SQL = " & strSQL)
                    MsgBox("Dublicate QSO", vbCritical, "Dupe")

                Case Else

                    LogError(Err(), "SQL = " & strSQL)
                    MsgBox("Error in saving QSO" & Err().Number, vbExclamation, "Error")

            End Select


        Finally
            ' Runs whether the save succeeded or failed.
            If FcnCheckContestTime() Then
                ' Real-time mode can switch on or off here, depending on FcnCheckContestTime at
                ' the moment of the save attempt.
                ChkRealTime.Checked = True
            Else
                ChkRealTime.Checked = False
            End If
        End Try

    End Sub

    ''' <summary>
    ''' A duplicate is any stored row with the same Station 1, Station 2, mode and band. The order
    ''' of the two callsigns matters: A/B and B/A count as different. When editing, the row being
    ''' edited is left out, so saving it unchanged is not a duplicate. Any count above zero returns
    ''' True.
    ''' </summary>
    Private Function FcnIsItDupe() As Boolean
        Dim lngAllreadyLogged As Long = 0

        If lngEditMode > 0 Then
            lngAllreadyLogged = FcnRecordsCount("SELECT * FROM qsos WHERE id<>" & lngEditMode & " AND qCallsign1 = '" & FcnSqlText(TextBox1.Text) & "' AND qCallsign2 = '" & FcnSqlText(TextBox10.Text) & "' AND qMode = '" & FcnSqlText(CboMode.Text) & "' AND qBand = " & CboBand.Text)
        Else
            lngAllreadyLogged = FcnRecordsCount("SELECT * FROM qsos WHERE qCallsign1 = '" & FcnSqlText(TextBox1.Text) & "' AND qCallsign2 = '" & FcnSqlText(TextBox10.Text) & "' AND qMode = '" & FcnSqlText(CboMode.Text) & "' AND qBand = " & CboBand.Text)
        End If

        Return If(lngAllreadyLogged = 0, False, True)

    End Function

    ''' <summary>
    ''' Rebuilds the grid from the database on every call. The DataTable columns are created without
    ''' a type, so they hold strings. Rows come newest first by qDate.
    ''' </summary>
    Private Sub ListGridViewing()
        Me.SuspendLayout()
        Dim dt As New DataTable

        Dim cId As New DataColumn("Id")
        Dim [cDate] As New DataColumn("Date")
        Dim cBand As New DataColumn("Band")
        Dim cMode As New DataColumn("Mode")
        Dim cStation1 As New DataColumn("Station 1")
        Dim cReport1 As New DataColumn("Report1")
        Dim cMsg1 As New DataColumn("Msg1")
        Dim cStation2 As New DataColumn("Station 2")
        Dim cReport2 As New DataColumn("Report2")
        Dim cMsg2 As New DataColumn("Msg2")
        Dim cPoints As New DataColumn("Points")

        dt.Columns.Add(cId)
        dt.Columns.Add([cDate])
        dt.Columns.Add(cBand)
        dt.Columns.Add(cMode)
        dt.Columns.Add(cStation1)
        dt.Columns.Add(cReport1)
        dt.Columns.Add(cMsg1)
        dt.Columns.Add(cStation2)
        dt.Columns.Add(cReport2)
        dt.Columns.Add(cMsg2)
        dt.Columns.Add(cPoints)

        Dim cnn As IDbConnection = CreateConnection(strConnectCommand)
        Dim strWhere As String = ""

        ' The filter applies only when CheckBox1 is checked and TextBox1 has text. It matches the
        ' text anywhere in either callsign, so "OH" finds both "OH2ABC" and "SM/OH1X".
        If TextBox1.Text <> "" And CheckBox1.Checked Then
            strWhere = " WHERE qCallsign1 LIKE '%" & FcnSqlText(TextBox1.Text) & "%' or qCallsign2 LIKE '%" & FcnSqlText(TextBox1.Text) & "%' "
        End If

        cnn.Open()
        Dim dr As OleDbDataReader = ExecuteReader("SELECT * FROM qsos " & strWhere & " order by qDate Desc", cnn)

        While dr.Read()
            Dim row As DataRow = dt.NewRow()

            ' Be safe with makeing list, database structure might change and not have all columns in all versions.
            row("Id") = dr("Id")
            row("Date") = FcnUTC(GetValueOrDefault(Of DateTime)(dr, "qDate"))
            row("Band") = GetValueOrDefault(Of String)(dr, "qBand")
            row("Mode") = GetValueOrDefault(Of String)(dr, "qMode")
            row("Station 1") = GetValueOrDefault(Of String)(dr, "qCallsign1")
            row("Report1") = GetValueOrDefault(Of String)(dr, "qReport1")
            row("Msg1") = GetValueOrDefault(Of String)(dr, "qMsg1")
            row("Station 2") = GetValueOrDefault(Of String)(dr, "qCallsign2")
            row("Report2") = GetValueOrDefault(Of String)(dr, "qReport2")
            row("Msg2") = GetValueOrDefault(Of String)(dr, "qMsg2")
            row("Points") = GetValueOrDefault(Of Integer)(dr, "qPoints")

            dt.Rows.Add(row)
        End While

        dr.Close() : cnn.Close()

        Dim paddingValue As New Padding(10, 0, 0, 0)

        With DataGridView1

            ' Binding a new table regenerates the grid columns, which is why every width and
            ' alignment below is set again on each call.
            .DataSource = dt

            ' The Id column stays in the table, so each grid row keeps its qsos id while the
            ' column is hidden.
            .Columns("Id").Visible = False

            .Columns("Date").Width = 110
            .Columns("Date").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Date").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            .Columns("Band").Width = 70
            .Columns("Band").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Band").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            .Columns("Mode").Width = 70
            .Columns("Mode").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Mode").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            .Columns("Station 1").Width = 100
            .Columns("Station 1").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("Station 1").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            ' A 10-pixel left padding sets the left-aligned callsigns off the cell border.
            .Columns("Station 1").DefaultCellStyle.Padding = paddingValue

            .Columns("Report1").Width = 70
            .Columns("Report1").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Report1").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            .Columns("Msg1").Width = 70
            .Columns("Msg1").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Msg1").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            .Columns("Station 2").Width = 100
            .Columns("Station 2").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("Station 2").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("Station 2").DefaultCellStyle.Padding = paddingValue

            .Columns("Report2").Width = 70
            .Columns("Report2").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Report2").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            .Columns("Msg2").Width = 70
            .Columns("Msg2").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Msg2").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            .Columns("Points").Width = 70
            .Columns("Points").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Points").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' Index 2 is the Band column (after Id and Date); it stretches to fill the width left
            ' by the fixed columns.
            .Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End With
        strWhere = ""
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Changing the mode resets both reports to that mode's default, overwriting any report typed
    ''' so far, and returns focus to the first callsign.
    ''' </summary>
    Private Sub CboMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboMode.SelectedIndexChanged
        If CboMode.Text = "CW" Then
            CboSent.Text = "599" : CboRec.Text = "599"
        Else
            CboSent.Text = "59" : CboRec.Text = "59"
        End If
        TextBox1.Focus()
    End Sub

    Private Sub CboMode_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CboMode.KeyPress
        ' Typed characters are discarded, so the mode can only be changed by picking from the
        ' list.
        e.Handled = True
    End Sub

    Private Sub CboBand_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CboBand.KeyPress
        ' Typed characters are discarded, so the band can only be changed by picking from the
        ' list.
        e.Handled = True
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Does nothing in edit mode. Otherwise it looks up member status for the callsign and then
    ''' moves a pending str1stRef into the first message field. Clearing str1stRef means it is used
    ''' only once. With CheckBox1 checked, the grid is also filtered live as the callsign is typed.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

        If lngEditMode > 0 Then Return

        SetMemberStatus()

        If str1stRef <> "" Then
            TextBox2.Text = str1stRef : str1stRef = ""
        End If

        If CheckBox1.Checked Then ListGridViewing()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' The grid is reloaded after every attempt, including one stopped by validation or found
        ' to be a duplicate.
        SubWriteQso() : ListGridViewing()

    End Sub

    ''' <summary>
    ''' The checks run in this order. With both messages filled but both callsigns empty, the first
    ''' two checks pass, since each needs both of its fields empty. The third check then fires
    ''' because "" equals "". blnNoMessages hides only the validation messages; the duplicate
    ''' message below is always shown.
    ''' </summary>
    Private Sub SubWriteQso(Optional ByVal blnNoMessages As Boolean = False)

        ' blnNoMessages will not popout messages when true

        If TextBox2.Text = "" And TextBox1.Text = "" Then
            If blnNoMessages = False Then MsgBox("Callsign and Message needed", vbExclamation, "Check Message")
            TextBox1.Focus()
            Return
        End If
        If TextBox3.Text = "" And TextBox10.Text = "" Then
            If blnNoMessages = False Then MsgBox("Callsign and Message needed", vbExclamation, "Check Message")
            TextBox10.Focus()
            Return
        End If
        If TextBox1.Text = TextBox10.Text Then
            If blnNoMessages = False Then MsgBox("Stations must have different Callsigns", vbExclamation, "Check Station")
            TextBox10.Focus()
            Return
        End If

        If TextBox2.Text = "" Then
            If blnNoMessages = False Then MsgBox("Message needed", vbExclamation, "Check Message")
            TextBox2.Focus()
            Return
        End If
        If TextBox1.Text = "" Then
            If blnNoMessages = False Then MsgBox("Callsign needed", vbExclamation, "Check Callsign")
            TextBox1.Focus()
            Return
        End If
        If TextBox10.Text = "" Then
            If blnNoMessages = False Then MsgBox("Callsign needed", vbExclamation, "Check Callsign")
            TextBox10.Focus()
            Return
        End If

        ' blnStay is True while the duplicate check runs and while its message box is open.
        ' TextBox1 losing focus to that box therefore does not move focus on to TextBox2.
        blnStay = True
        If FcnIsItDupe() Then
            MsgBox("Duplicate QSO", vbExclamation, "Duplicate")
            blnStay = False
            TextBox1.Focus()
            Return
        Else
            blnStay = False
            SubSaveQso()
        End If

    End Sub

    ''' <summary>
    ''' Skipped while blnStay is set. Otherwise it consumes any pending str1stRef into TextBox2 and,
    ''' once a callsign has been typed, moves focus to the message field.
    ''' </summary>
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus

        If blnStay Then Return

        If str1stRef <> "" Then
            TextBox2.Text = str1stRef : str1stRef = ""
        End If

        If Len(TextBox1.Text) > 0 Then
            TextBox2.Focus()
        End If
    End Sub

    Private Sub WriteCabrilloLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WriteCabrilloLogToolStripMenuItem.Click

        ' The export needs the own callsign. Without it, the form switches to the parameters tab,
        ' where it is entered.
        If TextBox4.Text = "" Then
            MsgBox("Please enter your callsign to proceed.", vbCritical, "Callsign Needed")
            TabControl1.SelectedIndex = 1

            Return
        End If

        SubWriteCabrillo2(TextBox4.Text)

    End Sub

    Public Sub SubWriteCabrillo2(ByVal strCall As String)

        Dim saveFileDialog As New SaveFileDialog()

        ' The file name is the lower-cased callsign, so "OH2ABC" gives "oh2abc.cbr".
        saveFileDialog.FileName = LCase(strCall) & ".cbr"
        saveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        saveFileDialog.Filter = "Cabrillo files (*.cbr)|*.cbr"
        ' This second assignment replaces the Documents folder set above, so the dialog opens in
        ' the program's startup folder.
        saveFileDialog.InitialDirectory = Application.StartupPath

        ' Show the SaveFileDialog and await the user's choice
        If saveFileDialog.ShowDialog() = DialogResult.OK Then
            ' Call the method to write the Cabrillo file with the selected file path
            WriteQSOToTextFile2(saveFileDialog.FileName)
        End If

    End Sub

    ''' <summary>
    ''' Writes the header from Parameters, one QSO line per stored contact, then END-OF-LOG. Errors
    ''' are written to the console and error log and shown, and the connection is closed in every
    ''' case.
    ''' </summary>
    Public Sub WriteQSOToTextFile2(ByVal filePath As String)

        Dim rs As IDataReader
        ' The connection is opened before the Try. A failure to open it goes straight to the
        ' caller without being logged here; once it is open, the Finally closes it.
        Dim cn As IDbConnection = CreateConnection(strConnectCommand)
        cn.Open()

        Try

            rs = ExecuteReader("SELECT * FROM qsos", cn)

            If rs Is Nothing Then
                ' Handle error.
                Throw New ArgumentException("Rs cannot be null or empty and must be positioned before the first record.")
            End If

            If String.IsNullOrEmpty(filePath) Then
                ' Handle error.
                Throw New ArgumentException("filePath cannot be null or empty.")
            End If

            ' If the old file cannot be deleted, the exception goes to the Catch and no new file
            ' is written.
            If File.Exists(filePath) Then
                LogTrace("Deleting old Cabrillo file...")
                File.Delete(filePath)
            End If

            Using writer As StreamWriter = New StreamWriter(filePath)

                ' The header lines are fixed text, apart from the station details taken from
                ' Parameters.
                writer.WriteLine("START-OF-LOG: 3.0")
                writer.WriteLine("CONTEST:INTERNATIONAL NAVAL CONTEST")
                writer.WriteLine("CALLSIGN:" & Parameters.parCallsign)
                writer.WriteLine("MEMBER-NRO:" & Parameters.parMemberNro)
                writer.WriteLine("NAME:" & Parameters.parName)
                ' Multi-line addresses are joined with commas and a trailing comma is dropped,
                ' e.g. "Street 1" + CRLF (or LF) + "Town" + CRLF becomes "Street 1,Town".
                writer.WriteLine("ADDRESS:" & Parameters.parAddress.Replace(vbCrLf, ",").Replace(vbLf, ",").TrimEnd(","c))
                writer.WriteLine("EMAIL:" & Parameters.parEmail)
                writer.WriteLine("CLASS-INFO:D")

                writer.WriteLine("CREATED-BY: Naval Logger SWL")

                ' Process each record in the Recordset

                While rs.Read() = True

                    Dim strBand As String = GetValueOrDefault(Of String)(rs, "qBand")
                    Dim strMode As String = GetValueOrDefault(Of String)(rs, "qMode")
                    ' The date uses the shared strDateformat, and the time is 24-hour hours and
                    ' minutes, so 14:05 becomes "1405".
                    Dim strDate As String = Format(GetValueOrDefault(Of DateTime)(rs, "qDate"), strDateformat)
                    Dim strTime As String = Format(GetValueOrDefault(Of DateTime)(rs, "qDate"), "HHmm")
                    Dim strCallsign1 As String = GetValueOrDefault(Of String)(rs, "qCallsign1")
                    Dim strReport1 As String = GetValueOrDefault(Of String)(rs, "qReport1")
                    Dim strMsg1 As String = GetValueOrDefault(Of String)(rs, "qMsg1")
                    Dim strCallsign2 As String = GetValueOrDefault(Of String)(rs, "qCallsign2")
                    Dim strReport2 As String = GetValueOrDefault(Of String)(rs, "qReport2")
                    Dim strMsg2 As String = GetValueOrDefault(Of String)(rs, "qMsg2")

                    ' Each QSO line is "QSO:" followed directly by the band, then mode, date,
                    ' time, Station 1, report, message, Station 2, report and message. The fields
                    ' are separated by tabs, with no tab after the last message.
                    Dim strCabinfo As String = "QSO:" &
                        String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}",
                             strBand & vbTab, strMode & vbTab, strDate & vbTab, strTime & vbTab,
                             strCallsign1 & vbTab, strReport1 & vbTab, strMsg1 & vbTab,
                             strCallsign2 & vbTab, strReport2 & vbTab, strMsg2)

                    writer.WriteLine(strCabinfo)
                End While

                ' The footer is written after the last QSO line, and also on its own when the
                ' table is empty.
                writer.WriteLine("END-OF-LOG:")

                ' Close the StreamWriter
                writer.Close()

            End Using

            ' Close the Recordset
            rs.Close()

        Catch ex As Exception

            ' Reflection supplies this method's name, WriteQSOToTextFile2, for the console line
            ' and the error log.
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            LogError(Err(), "Error in metod " & methodName & ": " & ex.Message)
            MsgBox(ex.Message)

        Finally
            cn.Close()
        End Try


    End Sub

End Class

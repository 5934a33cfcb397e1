Imports zalsalio

''' <summary>
''' One test a job of Naval Logger SWL, each from the user's input.
''' </summary>
Public Class SwlJobTests
    Inherits SwlTest

    <Fact>
    Public Sub FirstStartCreatesSwlDatabaseAndOpensOnParameters()
        ' A first start creates the SWL database with the members, preferences and xparameters
        ' tables, plus a qsos table whose columns hold two heard stations.
        Assert.True(File.Exists(Folder & "Naval Logger SWL.mdb"))
        Dim conn = CreateConnection(strConnectCommand)
        conn.Open()
        For Each table In {"members", "preferences", "xparameters"}
            ExecuteReader("SELECT * FROM " & table, conn).Close()
        Next
        Dim qsos = ExecuteReader("SELECT qCallsign1, qReport1, qMsg1, qCallsign2, qReport2, qMsg2 FROM qsos", conn)
        ' The new qsos table is empty.
        Assert.False(qsos.Read())
        conn.Close()
        ' The window title carries the program name and the assembly version.
        Assert.StartsWith("Naval Contest Logger SWL " & My.Application.Info.Version.ToString, Frm.Text)
        ' With no station saved yet, the form opens on the parameters tab (index 1), and the QSO
        ' count is blank.
        Assert.Equal(1, Frm.TabControl1.SelectedIndex)
        Assert.Equal("", Frm.Label23.Text)
    End Sub

    <Fact>
    Public Sub StationParametersStayOverRestart()
        SaveStation("OH2SWL")
        ' Disposing the form and making fresh parameters drops what was held in memory, so the
        ' values below can only come from the database.
        Frm.Dispose()
        Parameters = New ClsParameters
        Start()
        Assert.Equal({"OH2SWL", "MI123", "Sam Listener", "Street 1", "sam@example.com"},
                     {Frm.TextBox4.Text, Frm.TextBox5.Text, Frm.TextBox6.Text, Frm.TextBox7.Text, Frm.TextBox9.Text})
        ' With a station saved, the restart opens on the logging tab.
        Assert.Equal(0, Frm.TabControl1.SelectedIndex)
    End Sub

    <Fact>
    Public Sub HeardQsoIsStoredCountedAndRefused()
        SaveStation("OH2SWL")
        ' The arguments are the first station and its message, the second station and its message,
        ' then band and mode.
        Assert.Empty(LogQso("OH1AA", "MI12", "OH3BB", "005"))
        Assert.Empty(LogQso("OH5DD", "123", "OH6EE", "", "40", "SSB"))
        ' CW gives both reports 599, the log key is the station callsign, and the member-style
        ' MI12 makes this a 10-point QSO.
        Assert.Equal(1, Count("qCallsign1='OH1AA' AND qReport1='599' AND qMsg1='MI12' AND qCallsign2='OH3BB' AND qReport2='599' AND qMsg2='005' AND qBand=80 AND qMode='CW' AND qLogKey='OH2SWL' AND qPoints=10"))
        ' SSB gives report 59, and this QSO, with 123 and an empty second message, is stored at 0
        ' points.
        Assert.Equal(1, Count("qCallsign1='OH5DD' AND qReport1='59' AND qCallsign2='OH6EE' AND qMode='SSB' AND qBand=40 AND qPoints=0"))
        ' The grid lists the newest QSO first.
        Assert.Equal({"OH5DD", "OH1AA"}, GridColumn("Station 1"))
        ' Read in order: 2 QSOs, a blank label, 1 ten-point QSO, 10 points, 1 multiplier and a
        ' score of 10.
        Assert.Equal({"2", "", "1", "10", "1", "10"}, {Frm.Label23.Text, Frm.Label24.Text, Frm.Label25.Text, Frm.Label26.Text, Frm.Label27.Text, Frm.Label22.Text})
        ' Each missing or repeated field gets its own message, and no row is stored.
        Assert.Equal({"Check Message: Callsign and Message needed"}, LogQso("", "", "OH7GG", "001"))
        Assert.Equal({"Check Station: Stations must have different Callsigns"}, LogQso("OH7GG", "001", "OH7GG", "002"))
        Assert.Equal({"Check Message: Message needed"}, LogQso("OH7GG", "", "OH8HH", "002"))
        Assert.Equal({"Check Callsign: Callsign needed"}, LogQso("OH7GG", "001", "", "002"))
        ' The same pair of stations is refused even with a different second message.
        Assert.Equal({"Duplicate: Duplicate QSO"}, LogQso("OH1AA", "MI12", "OH3BB", "006"))
        ' Only the two valid QSOs were stored.
        Assert.Equal(2, Count("1=1"))
    End Sub

    <Fact>
    Public Sub EnterAndTabLeadThroughBothStations()
        SaveStation("OH2SWL")
        ' Activating the form lets ActiveControl follow the focus moves.
        Frm.Activate()
        Frm.TextBox1.Text = "OH1AA"
        ' Enter and Tab both move on, through first call, first message, second call and second
        ' message, then to Save.
        Raise(Frm.TextBox1, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Assert.Same(Frm.TextBox2, Frm.ActiveControl)
        Frm.TextBox2.Text = "MI12"
        Raise(Frm.TextBox2, "OnKeyPress", New KeyPressEventArgs(ChrW(9)))
        Assert.Same(Frm.TextBox10, Frm.ActiveControl)
        Frm.TextBox10.Text = "OH3BB"
        Raise(Frm.TextBox10, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Assert.Same(Frm.TextBox3, Frm.ActiveControl)
        Frm.TextBox3.Text = "005"
        Raise(Frm.TextBox3, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Assert.Same(Frm.Button1, Frm.ActiveControl)
    End Sub

    <Fact>
    Public Sub EditThenDeleteQsoFromGrid()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "005")
        LogQso("OH5DD", "123", "OH6EE", "456")
        ' Row 1 is the older OH1AA QSO; the double click loads its four fields into the entry
        ' boxes.
        Raise(Frm.DataGridView1, "OnCellDoubleClick", New DataGridViewCellEventArgs(4, 1))
        Assert.Equal({"OH1AA", "MI12", "OH3BB", "005"}, {Frm.TextBox1.Text, Frm.TextBox2.Text, Frm.TextBox10.Text, Frm.TextBox3.Text})
        Frm.TextBox3.Text = "RN7"
        ' Saving after the edit updates that row: the count stays at 2, and RN7 keeps it at 10
        ' points.
        Frm.Button1.PerformClick()
        Assert.Equal(1, Count("qCallsign1='OH1AA' AND qMsg2='RN7' AND qPoints=10"))
        Assert.Equal(2, Count("1=1"))
        Dim shown As List(Of String)
        Using d As New Dialogs(DialogResult.Yes)
            ' A right click asks before deleting, and answering Yes deletes the row.
            Raise(Frm.DataGridView1, "OnCellMouseUp", New DataGridViewCellMouseEventArgs(4, 1, 5, 5, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)))
            shown = d.Shown
        End Using
        Assert.Equal({"Deleting Qso: Warning: Deleting this OH1AA qso from the 'qsos' table. Proceed?", "Ready: Record deleted successfully."}, shown)
        Assert.Equal(0, Count("qCallsign1='OH1AA'"))
        ' One backup is made before the delete.
        Assert.Single(Backups())
        Assert.Equal({"OH5DD"}, GridColumn("Station 1"))
        ' The QSO count follows the delete.
        Assert.Equal("1", Frm.Label23.Text)
        ' A left click on a row starts no edit.
        Raise(Frm.DataGridView1, "OnCellMouseUp", New DataGridViewCellMouseEventArgs(4, 0, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)))
        ' This QSO is added as a new row rather than overwriting a loaded one.
        LogQso("OH7GG", "789", "OH8HH", "012")
        Assert.Equal({"OH7GG", "OH5DD"}, GridColumn("Station 1"))
    End Sub

    <Fact>
    Public Sub SearchModeListsEitherStationContainingText()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "005")
        LogQso("OH5DD", "123", "OH6EE", "456")
        ' In search mode, the first call box filters the grid instead of taking a new call.
        Frm.CheckBox1.Checked = True
        ' 3B occurs only in OH3BB, the second station of the first QSO, and that QSO still
        ' matches.
        Frm.TextBox1.Text = "3B"
        Assert.Equal({"OH1AA"}, GridColumn("Station 1"))
        ' H5 matches OH5DD as the first station.
        Frm.TextBox1.Text = "H5"
        Assert.Equal({"OH5DD"}, GridColumn("Station 1"))
        Frm.CheckBox1.Checked = False
        ' Leaving search mode lists both QSOs again.
        Assert.Equal(2, Frm.DataGridView1.Rows.Count)
    End Sub

    <Fact>
    Public Sub MemberLookupForBothStations()
        ' Two members with two references each are written straight into the members table.
        For Each member In {"OH1AA,MI12,1", "OH1AA,MI99,2", "OH3BB,RN7,3", "OH3BB,RN8,4"}
            Dim f = member.Split(","c)
            UpdateWithSQL("INSERT INTO members (Callsign, Reference, Pref, Suff) VALUES ('" & f(0) & "', '" & f(1) & "', 'OH', " & f(2) & ")")
        Next
        SaveStation("OH2SWL")
        ' OH3BB is heard once with RN8, the second of its references.
        LogQso("OH9ZZ", "001", "OH3BB", "RN8")
        Frm.TextBox1.Text = "OH1AA"
        ' Typing a member call titles the group with it, lists its references and fills in the
        ' first one, MI12, as the message.
        Assert.Equal("OH1AA:s Member Statistic", Frm.GroupBox2.Text)
        Assert.Equal("MI12" & vbCrLf & "MI99" & vbCrLf, Frm.Label37.Text)
        Assert.Equal("MI12", Frm.TextBox2.Text)
        ' Clicking the list moves on to the next reference.
        Raise(Frm.Label37, "OnClick", EventArgs.Empty)
        Assert.Equal("MI99", Frm.TextBox2.Text)
        Frm.TextBox10.Text = "OH3BB"
        Assert.Equal("OH3BB:s Member Statistic", Frm.GroupBox3.Text)
        ' For OH3BB the message is RN8, the reference it was last heard with, not the first one
        ' listed.
        Assert.Equal("RN7" & vbCrLf & "RN8" & vbCrLf, Frm.Label15.Text)
        Assert.Equal("RN8", Frm.TextBox3.Text)
        Frm.TextBox10.Text = "OH4XX"
        ' An unknown call resets the title, shows N/A and clears the message.
        Assert.Equal({"Member Statistic", "N/A", ""}, {Frm.GroupBox3.Text, Frm.Label15.Text, Frm.TextBox3.Text})
    End Sub

    <Fact>
    Public Sub WriteCabrilloAsksCallsignThenWritesFileThatReadsBackWithItsPoints()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "RN7")
        LogQso("F5CCC", "MA77", "I2DDD", "012")
        ' With the callsign cleared, writing stops with a message and switches to the parameters
        ' tab.
        Frm.TextBox4.Text = ""
        Assert.Equal({"Callsign Needed: Please enter your callsign to proceed."}, ChooseFile(Frm.WriteCabrilloLogToolStripMenuItem, Folder & "x.cbr"))
        Assert.Equal(1, Frm.TabControl1.SelectedIndex)
        Frm.TextBox4.Text = "OH2SWL"
        ChooseFile(Frm.WriteCabrilloLogToolStripMenuItem, Folder & "oh2swl.cbr")
        Dim lines = File.ReadAllLines(Folder & "oh2swl.cbr")
        ' The header begins with the log version, contest name, callsign and member number, in
        ' that order.
        Assert.Equal({"START-OF-LOG: 3.0", "CONTEST:INTERNATIONAL NAVAL CONTEST", "CALLSIGN:OH2SWL", "MEMBER-NRO:MI123"}, lines.Take(4))
        ' CLASS-INFO:D is written for this log.
        Assert.Contains("CLASS-INFO:D", lines)
        ' QSO lines are tab-separated: band, mode, date as dd.MM.yyyy and time, then the call,
        ' report and message of each station.
        Assert.Contains("QSO:80" & vbTab & "CW" & vbTab & "05.12.2026" & vbTab & "1001" & vbTab & "OH1AA" & vbTab & "599" & vbTab & "MI12" & vbTab & "OH3BB" & vbTab & "599" & vbTab & "RN7", lines)
        Assert.Equal("END-OF-LOG:", lines.Last())
        ' Reading the file back scores it again: MI12 and MA77 each give 10 points.
        ChooseFile(Frm.OpenNewCabrilloLogToolStripMenuItem, Folder & "oh2swl.cbr")
        Assert.Equal(1, Count("qCallsign1='OH1AA' AND qPoints=10"))
        Assert.Equal(1, Count("qCallsign1='F5CCC' AND qPoints=10"))
    End Sub

    <Fact>
    Public Sub OpenCabrilloReplacesLogAndStation()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "RN7")
        ' The file mixes the tab-separated form this program writes with the space-separated
        ' Cabrillo form.
        File.WriteAllLines(Folder & "import.cbr", {"START-OF-LOG: 3.0", "CALLSIGN:OH9IMP", "MEMBER-NRO:YO44", "NAME:Imp Orter", "ADDRESS:Road 2", "EMAIL:imp@example.com",
            "QSO:40" & vbTab & "SSB" & vbTab & "14.12.2026" & vbTab & "1005" & vbTab & "DL1AB" & vbTab & "59" & vbTab & "MA77" & vbTab & "SP2CD" & vbTab & "57" & vbTab & "MA78",
            "QSO: 20 CW 2026-12-14 1110 G3XY 599 011 F5ZZ 579 012", "END-OF-LOG:"})
        ChooseFile(Frm.OpenNewCabrilloLogToolStripMenuItem, Folder & "import.cbr")
        ' Opening a log first makes one backup, then replaces the QSOs.
        Assert.Single(Backups())
        Assert.Equal(0, Count("qCallsign1='OH1AA'"))
        Assert.Equal(1, Count("qCallsign1='DL1AB' AND qReport1='59' AND qMsg1='MA77' AND qCallsign2='SP2CD' AND qReport2='57' AND qMsg2='MA78' AND qBand=40 AND qMode='SSB' AND qPoints=10"))
        ' Two serial messages give 1 point; the space form yields band 20 and a report after each
        ' call.
        Assert.Equal(1, Count("qCallsign1='G3XY' AND qMsg1='011' AND qCallsign2='F5ZZ' AND qMsg2='012' AND qBand=20 AND qMode='CW' AND qPoints=1"))
        ' The date 2026-12-14 and time 1110 become one date.
        Assert.Equal(New Date(2026, 12, 14, 11, 10, 0), FcnGetValue(Of Date)("SELECT qDate FROM qsos WHERE qCallsign1='G3XY'"))
        ' The header's callsign, member number, name and email replace the station fields.
        Assert.Equal({"OH9IMP", "YO44", "Imp Orter", "imp@example.com"}, {Frm.TextBox4.Text, Frm.TextBox5.Text, Frm.TextBox6.Text, Frm.TextBox9.Text})
        ' G3XY at 11:10 is listed before DL1AB at 10:05.
        Assert.Equal({"G3XY", "DL1AB"}, GridColumn("Station 1"))
        File.WriteAllLines(Folder & "short.cbr", {"CALLSIGN:OH9IMP", "QSO: 20 CW 2026-12-14 1110 G3XY 599"})
        ' A QSO line cut off after the first report is reported in one message.
        Assert.Single(ChooseFile(Frm.OpenNewCabrilloLogToolStripMenuItem, Folder & "short.cbr"))
    End Sub

    <Fact>
    Public Sub BackupRestoreAndEmptyLog()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "RN7")
        Using d As New Dialogs()
            Frm.CreateBackupToolStripMenuItem.PerformClick()
            ' Creating a backup shows one confirmation.
            Assert.Equal({"Backup: Backups created successfully!"}, d.Shown)
        End Using
        Dim backup = Backups().Single()
        Threading.Thread.Sleep(1100) ' backups are named to the second
        Using d As New Dialogs(DialogResult.Yes)
            ' Emptying the log asks first and then makes its own backup, hence two backups.
            Frm.EmptyLogToolStripMenuItem.PerformClick()
            Assert.Equal({"Deleting All: Warning: Deleting all records from the 'qsos' table. Proceed?", "Ready: Records deleted successfully."}, d.Shown)
        End Using
        Assert.Equal(0, Count("1=1"))
        Assert.Equal(2, Backups().Length)
        ' The live file is refused under two spellings of its path, and it stays in place.
        For Each strLive In {"Naval Logger SWL.mdb", "./Naval Logger SWL.mdb"}
            Assert.Equal({"Fail: You can't restore the database over itself."}, ChooseFile(Frm.RestoreBackupToolStripMenuItem, Folder & strLive))
        Next
        Assert.True(File.Exists(Folder & "Naval Logger SWL.mdb"))
        Dim filter As String = ""
        ' The chooser hands back the dialog's filter, which offers only .mdb files.
        Assert.Equal({"Ready: Database restored succesfully."}, ChooseFile(Frm.RestoreBackupToolStripMenuItem, backup, filter))
        Assert.Equal("Access-databases (*.mdb)|*.mdb", filter)
        ' Restoring uses up the backup file, and the grid shows the restored QSO.
        Assert.False(File.Exists(backup))
        Assert.Equal(1, Count("qCallsign1='OH1AA'"))
        Assert.Equal({"OH1AA"}, GridColumn("Station 1"))
    End Sub

    <Fact>
    Public Sub CopyQsoTablePutsRowsOnClipboard()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "RN7")
        LogQso("OH5DD", "123", "OH6EE", "456")
        Using d As New Dialogs()
            Frm.CopyQsoTableToClipboardToolStripMenuItem.PerformClick()
            ' The message has an empty title.
            Assert.Equal({": Table copied to Clipboard"}, d.Shown)
        End Using
        ' Read from Mono's own clipboard store: asking the X server (Clipboard.GetText) can wait
        ' forever under Xvfb.
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Instance
        Dim store = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Clipboard", flags).GetValue(Nothing)
        Dim text = CStr(store.GetType().GetField("plain_text_source", flags).GetValue(store))
        ' Each row gives the first call, its report and message, then the second call,
        ' tab-separated.
        Assert.Contains("OH1AA" & vbTab & "599" & vbTab & "MI12" & vbTab & "OH3BB", text)
        Assert.Contains("OH5DD", text)
    End Sub

    <Fact>
    Public Sub MultipliersWindowListsCountedPairs()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "RN7")
        ' OH1AA with MI12 is heard twice, and OH5DD sends the serial 005.
        LogQso("OH1AA", "MI12", "OH5DD", "005", "40")
        Dim pairs As New List(Of String)
        ' InWindow opens the window from the menu, and the callback reads its grid before closing
        ' it.
        InWindow(Frm.MultiplayersToolStripMenuItem1, "FrmMultiplayers", Sub(form)
                                                                         For Each row As DataGridViewRow In CType(form, FrmMultiplayers).DataGridView1.Rows
                                                                             pairs.Add(row.Cells(0).Value & " " & row.Cells(1).Value)
                                                                         Next
                                                                         form.Close()
                                                                     End Sub)
        ' Each member-style call and message pair is listed once, and OH5DD with 005 is not
        ' listed. The window's row order is not fixed, hence the sort.
        Assert.Equal({"OH1AA MI12", "OH3BB RN7"}, pairs.OrderBy(Function(p) p))
        ' The multiplier count equals the number of listed pairs.
        Assert.Equal("2", Frm.Label27.Text)
    End Sub

    <Fact>
    Public Sub ClockAboutFolderHelpAndClose()
        Frm.ChkRealTime.Checked = True
        Frm.DateTimePicker1.Value = New Date(2020, 1, 1)
        Using d As New Dialogs(DialogResult.No)
            ' In real time a tick sets the clock to the current UTC time; the empty member list
            ' also makes it ask, and the answer is No.
            Raise(Frm.Timer1, "OnTick", EventArgs.Empty)
            Assert.Equal({"Update Memberlist: Memberlist needs updating!"}, d.Shown)
        End Using
        Assert.InRange(Frm.DateTimePicker1.Value, Date.UtcNow.AddMinutes(-1), Date.UtcNow.AddMinutes(1))
        Frm.ChkRealTime.Checked = False
        Frm.DateTimePicker1.Value = New Date(2020, 1, 1)
        ' Without real time, a tick leaves the chosen time alone.
        Raise(Frm.Timer1, "OnTick", EventArgs.Empty)
        Assert.Equal(New Date(2020, 1, 1), Frm.DateTimePicker1.Value)
        ' Counts the system-information sections in the program's log file.
        Dim traces = Function() Split(File.ReadAllText(Folder & "Naval Logger SWL.log"), "**System Information**").Length
        Dim before = traces()
        Using d As New Dialogs()
            ' The status label shows the About text with the version and adds one section to the
            ' log file.
            Frm.ToolStripStatusLabel1.PerformClick()
            Assert.StartsWith("Naval Contest Logger: Version: " & My.Application.Info.Version.ToString, d.Shown.Single())
        End Using
        Assert.Equal(before + 1, traces())
        File.Delete(Record)
        ' Opening the folder starts explorer.exe on the program's folder, and Help opens the
        ' instructions page with xdg-open.
        Frm.OpenFolderToolStripMenuItem1.PerformClick()
        Dim strFolder = "explorer.exe " & Path.GetDirectoryName(Application.ExecutablePath)
        Assert.Equal(strFolder, Opened(strFolder))
        Frm.HelpToolStripMenuItem.PerformClick()
        Dim strHelp = "xdg-open https://www.swl-logger.example/navalloggerswlinstructions.htm"
        Assert.Equal(strHelp, Opened(strHelp))
        Frm.CboBand.Text = "20"
        Frm.CboMode.Text = "SSB"
        Using d As New Dialogs()
            ' Closing saves the parameters, band and mode included.
            Frm.Close()
            Assert.Equal({"Ready: Parameters saved successfully."}, d.Shown)
        End Using
        Parameters = New ClsParameters
        Start()
        ' After a fresh start, the band and mode chosen before closing come back.
        Assert.Equal({"20", "SSB"}, {Frm.CboBand.Text, Frm.CboMode.Text})
    End Sub

End Class

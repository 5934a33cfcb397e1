Imports zalsalio

''' <summary>
''' One test a job of Naval Logger, each from the user's input.
''' </summary>
Public Class JobTests
    Inherits ProgramTest

    ''' <summary>
    ''' Reads the Callsign cell of each row of the main grid, skipping the placeholder new row, so
    ''' an empty log gives an empty list. The list keeps grid order, and the tests expect newest
    ''' first: after OH2XY then OH3ZZ it is {"OH3ZZ", "OH2XY"}.
    ''' </summary>
    Private Function GridCalls() As List(Of String)
        Return Frm.DataGridView1.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells("Callsign").Value)).ToList()
    End Function

    ''' <summary>
    ''' The wildcard covers the part of the name that BackupIsADatedCopy shows holds the date as
    ''' dd.MM.yyyy. Deleting a QSO, emptying the log and importing a log are each expected to leave
    ''' exactly one such file.
    ''' </summary>
    Private Shared Function Backups() As String()
        Return Directory.GetFiles(Folder, "Backup *Naval Logger.mdb")
    End Function

    <Fact>
    Public Sub FirstStartCreatesDatabaseAndOpensOnParameters()
        ' Nothing runs before these checks, so the database file and its four tables must already
        ' exist when each test starts.
        Assert.True(File.Exists(Folder & "Naval Logger.mdb"))
        Dim conn = CreateConnection(strConnectCommand)
        conn.Open()
        For Each table In {"members", "preferences", "qsos", "xparameters"}
            ExecuteReader("SELECT * FROM " & table, conn).Close()
        Next
        Dim qsos = ExecuteReader("SELECT * FROM qsos", conn)
        ' Checks both ends of the qsos column list, Id first and qMsgOut last, so a column added
        ' or moved at either end fails here.
        Assert.Equal("Id", qsos.GetName(0))
        Assert.Equal("qMsgOut", qsos.GetName(qsos.FieldCount - 1))
        conn.Close()
        Assert.StartsWith("Naval Contest Logger " & GetType(FrmLogo).Assembly.GetName().Version.ToString, Frm.Text)
        Assert.Equal(1, Frm.TabControl1.SelectedIndex)
        Assert.Equal("", Frm.Label23.Text)
    End Sub

    <Fact>
    Public Sub StationParametersStayOverRestart()
        Frm.TextBox7.Text = "Street 1"
        Frm.TextBox8.Text = "OH1AB OH2CD"
        Frm.RadioButton2.Checked = True
        SaveStation("OH1AB", "MI123")
        ' Disposing the form and making new parameters and a new form reproduces a program
        ' restart. Timer1 is stopped so its clock and memberlist prompt don't interfere.
        Frm.Dispose()
        Parameters = New ClsParameters
        Frm = New FrmLogo()
        Frm.Timer1.Stop()
        ' "John Smith" and the e-mail address come back although this test never types them.
        Assert.Equal({"OH1AB", "MI123", "John Smith", "Street 1", "OH1AB OH2CD", "john@example.com"},
                     {Frm.TextBox4.Text, Frm.TextBox5.Text, Frm.TextBox6.Text, Frm.TextBox7.Text, Frm.TextBox8.Text, Frm.TextBox9.Text})
        Assert.True(Frm.RadioButton2.Checked)
        Assert.Equal(0, Frm.TabControl1.SelectedIndex)
    End Sub

    <Fact>
    Public Sub MemberNumberSetsClass()
        Frm.TextBox5.Text = "MI123"
        ' Raising OnLostFocus directly runs the member-number check that leaving the box would
        ' run. "MI123" gives class A with the class box left free.
        Raise(Frm.TextBox5, "OnLostFocus", EventArgs.Empty)
        Assert.StartsWith("Class A", Frm.ComboBox1.Text)
        Assert.True(Frm.ComboBox1.Enabled)
        Frm.TextBox5.Text = "123"
        Using d As New Dialogs()
            ' A number without letters is refused. The box is cleared, class F is forced and the
            ' class box is locked.
            Raise(Frm.TextBox5, "OnLostFocus", EventArgs.Empty)
            Assert.Equal({"Member Number Failure: Member number not real"}, d.Shown)
        End Using
        Assert.Equal("", Frm.TextBox5.Text)
        Assert.StartsWith("Class F", Frm.ComboBox1.Text)
        Assert.False(Frm.ComboBox1.Enabled)
        Assert.True(Typed(Frm.TextBox5, " "c))
        Assert.False(Typed(Frm.TextBox5, "M"c))
    End Sub

    <Fact>
    Public Sub LoggedQsoIsStoredCountedAndRefusedTwice()
        SaveStation("OH1AB")
        ' An empty result means no message was shown. Defaults are band 80 and mode CW, so CW
        ' sends 599 and SSB 59. A member reference such as MI12 scores 10 points and a plain
        ' serial such as 005 scores 1.
        Assert.Empty(LogQso("OH2XY", "MI12"))
        Assert.Empty(LogQso("OH3ZZ", "005", "40", "SSB"))
        Assert.Equal(1, Count("qCallsign='OH2XY' AND qBand=80 AND qMode='CW' AND qSent='599' AND qMsgOut='001' AND qMsgIn='MI12' AND qPoints=10"))
        Assert.Equal(1, Count("qCallsign='OH3ZZ' AND qBand=40 AND qMode='SSB' AND qSent='59' AND qMsgOut='002' AND qPoints=1"))
        ' The stored time is the picker's time less one minute, compared only to the minute.
        Assert.Equal(Frm.DateTimePicker1.Value.AddMinutes(-1).ToString("dd.MM.yyyy HH.mm"), FcnGetValue(Of Date)("SELECT qDate FROM qsos WHERE qCallsign='OH2XY'").ToString("dd.MM.yyyy HH.mm"))
        Assert.Equal({"OH3ZZ", "OH2XY"}, GridCalls())
        ' Two QSOs give Label23 "2", and Label22 "11" is the point total 10 + 1.
        Assert.Equal({"2", "1", "1", "11", "1", "11"}, {Frm.Label23.Text, Frm.Label24.Text, Frm.Label25.Text, Frm.Label26.Text, Frm.Label27.Text, Frm.Label22.Text})
        Assert.Equal("003", Frm.TextBox3.Text)
        ' The same call on the same band (80) is refused. MultipliersListTheCountedCalls shows the
        ' same call on 40 is accepted.
        Assert.Equal({"Duplicate: Duplicate QSO"}, LogQso("OH2XY", "MI12"))
        Assert.Equal({"Check Callsign: Callsign needed"}, LogQso("", "7"))
        Assert.Equal({"Check Message: Message needed"}, LogQso("OH4A", ""))
        Frm.TextBox1.Text = "OH5B"
        Frm.TextBox2.Text = "7"
        ' Enter in either the message box or the callsign box logs the QSO. Four QSOs and next
        ' serial 005 show that the duplicate and the two refused attempts used no serial numbers.
        Typed(Frm.TextBox2, ChrW(13))
        Frm.TextBox1.Text = "OH6C"
        Frm.TextBox2.Text = "8"
        Typed(Frm.TextBox1, ChrW(13))
        Assert.Equal(4, FcnTotalQsos())
        Assert.Equal("005", Frm.TextBox3.Text)
    End Sub

    <Fact>
    Public Sub EditedQsoIsSavedIntoItsRow()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        LogQso("OH3ZZ", "005")
        ' Row 1 is OH2XY, since the newest QSO is row 0. A double-click loads its call, message
        ' and original serial 001 into the entry boxes.
        Raise(Frm.DataGridView1, "OnCellDoubleClick", New DataGridViewCellEventArgs(1, 1))
        Assert.Equal({"OH2XY", "MI12", "001"}, {Frm.TextBox1.Text, Frm.TextBox2.Text, Frm.TextBox3.Text})
        Frm.TextBox2.Text = "006"
        Using New Dialogs()
            Frm.Button1.PerformClick()
        End Using
        ' Saving the edit rewrites the same row: the total stays 2, and the points drop to 1
        ' because 006 is no member reference.
        Assert.Equal(2, FcnTotalQsos())
        Assert.Equal(1, Count("qCallsign='OH2XY' AND qMsgIn='006' AND qPoints=1"))
        ' A left click on a row starts no edit.
        ClickRow(0, MouseButtons.Left)
        LogQso("OH4A", "007")
        ' OH3ZZ still has one row, so the next QSO was added as new and didn't overwrite the
        ' clicked row.
        Assert.Equal(1, Count("qCallsign='OH3ZZ'"))
        Assert.Equal(3, FcnTotalQsos())
    End Sub

    <Fact>
    Public Sub DeletedQsoIsBackedUpAndGone()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        LogQso("OH3ZZ", "005")
        Using d As New Dialogs(DialogResult.Yes)
            ' A right click on row 0, answered Yes, deletes the newest QSO, OH3ZZ, and makes a
            ' backup first.
            ClickRow(0, MouseButtons.Right)
            Assert.Equal("Ready: Record deleted successfully.", d.Shown.Last())
        End Using
        Assert.Equal({"OH2XY"}, GridCalls())
        Assert.Single(Backups())
        Assert.Equal("1", Frm.Label23.Text)
    End Sub

    <Fact>
    Public Sub SearchModeListsMatchingCallsigns()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        LogQso("OH3ZZ", "005")
        LogQso("SM5AB", "006")
        ' In search mode, typing in the callsign box filters the grid to matching calls instead of
        ' starting a QSO. SM5AB drops out.
        Frm.CheckBox1.Checked = True
        Frm.TextBox1.Text = "OH"
        Assert.Equal({"OH3ZZ", "OH2XY"}, GridCalls())
    End Sub

    <Fact>
    Public Sub MemberLookupOffersReferences()
        SaveStation("OH1AB")
        UpdateWithSQL("INSERT INTO members (Callsign, Reference, Name, Pref, Suff) VALUES ('OH2XY', 'MI12', 'Pekka', 'MI', 12)")
        UpdateWithSQL("INSERT INTO members (Callsign, Reference, Name, Pref, Suff) VALUES ('OH2XY', 'FN7', 'Pekka', 'FN', 7)")
        Frm.TextBox1.Text = "OH2XY"
        ' Label37 lists one reference per line. The test sorts only for this comparison and then
        ' uses the displayed order through refs(0) and refs(1).
        Dim refs = Frm.Label37.Text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"FN7", "MI12"}, refs.OrderBy(Function(r) r))
        Assert.Equal("Name found: Pekka", Frm.Label39.Text)
        Assert.Equal(refs(0), Frm.TextBox2.Text)
        ' Clicking the list moves the message box to the next reference.
        Raise(Frm.Label37, "OnClick", EventArgs.Empty)
        Assert.Equal(refs(1), Frm.TextBox2.Text)
        LogQso("OH2XY", refs(1))
        ' Once a reference has been logged for OH2XY, typing the call again offers that same
        ' reference.
        Frm.TextBox1.Text = "OH2XY"
        Assert.Equal(refs(1), Frm.TextBox2.Text)
    End Sub

    <Fact>
    Public Sub CabrilloLogIsWritten()
        ' A line break in the address becomes a comma in the Cabrillo ADDRESS line.
        Frm.TextBox7.Text = "Testikatu 5" & vbLf & "00100 Helsinki"
        SaveStation("OH1AB", "MI123")
        LogQso("OH2XY", "MI12")
        ChooseFile(Frm.WriteCabrilloLogToolStripMenuItem, Folder & "out.cbr")
        Dim lines = File.ReadAllLines(Folder & "out.cbr")
        Assert.Equal({"ADDRESS:Testikatu 5,00100 Helsinki"}, lines.Where(Function(l) l.Contains("Helsinki")))
        Assert.Equal({"START-OF-LOG: 3.0", "CALLSIGN:OH1AB", "MEMBER-NRO:MI123", "END-OF-LOG:"}, lines.Where(Function(l) l.StartsWith("START") OrElse l.StartsWith("CALLSIGN") OrElse l.StartsWith("MEMBER") OrElse l.StartsWith("END")))
        ' The QSO line is split on tabs, and field 3, the time, is dropped because it varies. The
        ' band is written as 80 right after "QSO:" and the date as today's UTC date.
        Assert.Equal({"QSO:80", "CW", Date.UtcNow.ToString("dd.MM.yyyy"), "OH1AB", "599", "001", "OH2XY", "599", "MI12"}, lines.Single(Function(l) l.StartsWith("QSO:")).Split(vbTab).Where(Function(f, i) i <> 3))
    End Sub

    <Fact>
    Public Sub AdifFileIsWritten()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12", "20", "SSB")
        ChooseFile(Frm.WriteADIFFileToolStripMenuItem, Folder & "out.adi")
        Dim text = File.ReadAllText(Folder & "out.adi")
        ' Each ADIF field carries its value's length. Band 20 is written as "20m", 3 characters.
        For Each field In {"<CALL:5>OH2XY", "<BAND:3>20m", "<MODE:3>SSB", "<STATION_CALLSIGN:5>OH1AB", "<SRX_STRING:4>MI12", "<STX_STRING:3>001", "<EOR>"}
            Assert.Contains(field, text)
        Next
    End Sub

    <Fact>
    Public Sub CabrilloLogReplacesTheLog()
        SaveStation("OH1AB")
        LogQso("OH9Z", "001")
        File.WriteAllLines(Folder & "in.cbr", {"START-OF-LOG: 3.0", "CALLSIGN: OH7CB", "NAME: Ann Other", "MEMBER-NRO: MI77", "CLASS-INFO: A",
            "QSO: 7000 CW 2026-12-14 0905 OH7CB 599 011 OH2XY 599 MI12", "QSO: 14000 SSB 2026-12-14 0910 OH7CB 59 012 OH3ZZ 59 O'BRIEN", "END-OF-LOG:"})
        ' The import replaces the whole log. OH9Z is gone, and a backup is made first.
        ChooseFile(Frm.OpenNewCabrilloLogToolStripMenuItem, Folder & "in.cbr")
        Assert.Single(Backups())
        Assert.Equal({"OH3ZZ", "OH2XY"}, GridCalls())
        ' The frequency 7000 becomes band 40. The date and time columns combine into a full
        ' timestamp.
        Assert.Equal(1, Count("qCallsign='OH2XY' AND qBand=40 AND qMsgOut='011' AND qMsgIn='MI12' AND qPoints=10 AND qDate='2026-12-14 09:05:00'"))
        Assert.Equal(1, Count("qCallsign='OH3ZZ' AND qMsgIn='O''BRIEN' AND qPoints=1"))
        Assert.Equal({"OH7CB", "MI77", "Ann Other", "Class A =  Naval stations all band mixed mode (single op)"}, {Frm.TextBox4.Text, Frm.TextBox5.Text, Frm.TextBox6.Text, Frm.ComboBox1.Text})
        ' The header fills the station fields. The next sent serial is 13, one past the last
        ' imported serial 012.
        Assert.Equal(13, Parameters.parLatestMsgOut)
    End Sub

    <Fact>
    Public Sub AdifLogReplacesTheLog()
        SaveStation("OH1AB")
        LogQso("OH9Z", "001")
        ' Everything up to <EOH> is header text and is skipped.
        File.WriteAllText(Folder & "in.adi", "Exported" & vbLf & "<EOH>" & vbLf &
            "<CALL:5>OH2XY <QSO_DATE:8>20261214 <TIME_ON:4>0905 <BAND:3>40m <MODE:2>CW <STATION_CALLSIGN:5>OH7CB <RST_SENT:3>599 <RST_RCVD:3>599 <STX_STRING:2>21 <SRX_STRING:4>MI12 <EOR>" & vbLf &
            "<CALL:5>OH3ZZ <QSO_DATE:8>20261214 <TIME_ON:4>0910 <BAND:3>20m <MODE:3>SSB <STATION_CALLSIGN:5>OH7CB <RST_SENT:2>59 <RST_RCVD:2>59 <STX_STRING:2>22 <SRX_STRING:3>004 <EOR>" & vbLf)
        ChooseFile(Frm.OpenADIFLogToolStripMenuItem, Folder & "in.adi")
        Assert.Single(Backups())
        Assert.Equal({"OH3ZZ", "OH2XY"}, GridCalls())
        Assert.Equal(1, Count("qCallsign='OH2XY' AND qBand=40 AND qMode='CW' AND qMsgOut='21' AND qPoints=10 AND qDate='2026-12-14 09:05:00'"))
        Assert.Equal(1, Count("qCallsign='OH3ZZ' AND qBand=20 AND qMode='SSB' AND qPoints=1"))
        ' The next serial follows the imported STX values 21 and 22: 023, padded to three digits.
        Assert.Equal("023", Frm.TextBox3.Text)
    End Sub

    <Fact>
    Public Sub BackupIsADatedCopy()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        Using d As New Dialogs()
            Frm.CreateBackupToolStripMenuItem.PerformClick()
            Assert.Equal({"Backup: Backups created successfully!"}, d.Shown)
        End Using
        ' The backup is a byte-for-byte copy, and its name carries the local date (Date.Now,
        ' unlike the UTC dates elsewhere).
        Assert.Equal(File.ReadAllBytes(Folder & "Naval Logger.mdb"), File.ReadAllBytes(Backups().Single()))
        Assert.Contains(Date.Now.ToString("dd.MM.yyyy"), Backups().Single())
    End Sub

    <Fact>
    Public Sub RestoredBackupBecomesTheLog()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        Using New Dialogs()
            Frm.CreateBackupToolStripMenuItem.PerformClick()
        End Using
        LogQso("OH3ZZ", "005")
        ' The "./" makes the path text differ from the open database's path, yet the restore must
        ' still be refused and leave both QSOs.
        Assert.Equal({"Fail: You can't restore the database over itself."}, ChooseFile(Frm.RestoreBackupToolStripMenuItem, Folder & "./Naval Logger.mdb"))
        Assert.Equal(2, FcnTotalQsos())
        ' The backup was taken before OH3ZZ was logged, so restoring it leaves only OH2XY.
        Dim shown = ChooseFile(Frm.RestoreBackupToolStripMenuItem, Backups().Single())
        Assert.Equal("Ready: Database restored succesfully.", shown.Last())
        Assert.Equal({"OH2XY"}, GridCalls())
        Assert.Equal(1, FcnTotalQsos())
    End Sub

    <Fact>
    Public Sub EmptiedLogStartsSerialsAgain()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        LogQso("OH3ZZ", "005")
        Using d As New Dialogs(DialogResult.Yes)
            ' Answering Yes empties the log after making one backup. The serial starts again at
            ' 001 whatever message the next QSO carries.
            Frm.EmptyLogToolStripMenuItem.PerformClick()
            Assert.Equal("Ready: Records deleted successfully.", d.Shown.Last())
        End Using
        Assert.Equal(0, FcnTotalQsos())
        Assert.Empty(GridCalls())
        Assert.Single(Backups())
        Assert.Equal("001", Frm.TextBox3.Text)
        LogQso("OH4A", "009")
        Assert.Equal(1, Count("qMsgOut='001'"))
    End Sub

    <Fact>
    Public Sub QsoTableGoesToClipboard()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        LogQso("OH3ZZ", "005")
        Using d As New Dialogs()
            Frm.CopyQsoTableToClipboardToolStripMenuItem.PerformClick()
            ' The message's title is empty, so the shown text starts with ": ".
            Assert.Equal({": Table copied to Clipboard"}, d.Shown)
        End Using
        Dim text = Clipboard.GetText()
        Assert.Contains("OH2XY", text)
        Assert.Contains("OH3ZZ", text)
    End Sub

    <Fact>
    Public Sub MultipliersListTheCountedCalls()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        LogQso("OH2XY", "MI12", "40")
        LogQso("OH3ZZ", "005")
        LogQso("SM5AB", "FN3")
        Dim rows As New List(Of String)
        ' The multipliers form is read while it is open, and PerformClick doesn't return until it
        ' closes. A 50 ms timer therefore waits until the form is visible, copies its rows and
        ' closes it; with no timer the click would never return.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   Dim f = Application.OpenForms.OfType(Of FrmMultiplayers).FirstOrDefault()
                                   If f Is Nothing OrElse Not f.Visible Then Exit Sub
                                   t.Stop()
                                   rows.AddRange(f.DataGridView1.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value) & " " & CStr(r.Cells(1).Value)))
                                   f.Close()
                               End Sub
            t.Start()
            Frm.ShowAllMultiplayersToolStripMenuItem.PerformClick()
        End Using
        ' OH2XY is listed once despite two bands, and OH3ZZ, logged with a plain serial, isn't
        ' counted. That gives 2 multipliers.
        Assert.Equal({"OH2XY MI12", "SM5AB FN3"}, rows)
        Assert.Equal("2", Frm.Label27.Text)
    End Sub

    <Fact>
    Public Sub RealTimeClockFollowsUtc()
        Frm.ChkRealTime.Checked = True
        Frm.DateTimePicker1.Value = New Date(2020, 1, 1)
        Frm.Timer1.Start()
        ' Answering No to the memberlist prompt lets the ticks go on. While real time is checked,
        ' each tick resets the picker to the current UTC time.
        Using d As New Dialogs(DialogResult.No)
            Dialogs.Pump(2)
            Assert.Contains("Update Memberlist: Memberlist needs updating!", d.Shown)
            Assert.InRange(Frm.DateTimePicker1.Value, DateTime.UtcNow.AddMinutes(-1), DateTime.UtcNow)
            Frm.ChkRealTime.Checked = False
            Frm.DateTimePicker1.Value = New Date(2020, 1, 1)
            Dialogs.Pump(1)
        End Using
        Frm.Timer1.Stop()
        ' With real time unchecked, a tick leaves a hand-set date alone.
        Assert.Equal(New Date(2020, 1, 1), Frm.DateTimePicker1.Value)
    End Sub

    <Fact>
    Public Sub AboutShowsVersionAndTracesSystem()
        Dim traced = Function() File.ReadAllLines(Folder & "Naval Logger.log").Count(Function(l) l.EndsWith("**System Information**"))
        Dim before = traced()
        Using d As New Dialogs()
            ' The status label opens About, which shows the version and the connection string.
            ' Each opening adds one "**System Information**" line to the program's log.
            Frm.ToolStripStatusLabel1.PerformClick()
            Assert.StartsWith("Naval Contest Logger: Version: " & GetType(FrmLogo).Assembly.GetName().Version.ToString, d.Shown.Single())
            Assert.Contains("Provider=Microsoft.Jet.OLEDB.4.0;", d.Shown.Single())
        End Using
        Assert.Equal(before + 1, traced())
    End Sub

    <Fact>
    Public Sub HelpHandsTheInstructionsToTheBrowser()
        ' Record is deleted so that only this menu's launch is found.
        File.Delete(Record)
        Frm.HelpToolStripMenuItem.PerformClick()
        Assert.Equal("xdg-open https://www.navallogger.example/navalloggerinstructions.htm", Opened("xdg-open https://www.navallogger.example/navalloggerinstructions.htm"))
    End Sub

    <Fact>
    Public Sub OpenFolderHandsTheProgramFolderToExplorer()
        File.Delete(Record)
        ' A plain program name has no "://", so explorer.exe goes to the framework's Process
        ' unchanged, with the folder as its argument.
        Frm.OpenFolderToolStripMenuItem1.PerformClick()
        Dim strFolder = Path.GetDirectoryName(Application.ExecutablePath)
        Assert.Equal("explorer.exe " & strFolder, Opened("explorer.exe " & strFolder))
    End Sub

    <Fact>
    Public Sub CloseEndsTheProgramAndARestartKeepsSerialBandAndMode()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12", "40", "SSB")
        Using d As New Dialogs()
            Frm.CloseToolStripMenuItem.PerformClick()
            ' DoEvents lets the close finish before the form is checked as disposed.
            Application.DoEvents()
            Assert.Equal({"Ready: Parameters saved successfully."}, d.Shown)
        End Using
        Assert.True(Frm.IsDisposed)
        Parameters = New ClsParameters
        Frm = New FrmLogo()
        Frm.Timer1.Stop()
        ' After the restart, the next serial, band and mode continue from the last QSO: 002, 40
        ' and SSB.
        Assert.Equal({"002", "40", "SSB"}, {Frm.TextBox3.Text, Frm.CboBand.Text, Frm.CboMode.Text})
    End Sub

End Class

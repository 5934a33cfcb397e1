Imports zalsalio

''' <summary>
''' The rules the logging jobs rest on: score, serials, duplicates, the Cabrillo and ADIF round
''' trips and imports of files with fields missing.
''' </summary>
Public Class LogRuleTests
    Inherits ProgramTest

    ''' <summary>
    ''' The log as the program stores it, oldest first, time to the minute.
    ''' </summary>
    Private Shared Function Qsos() As List(Of String)
        ' Each row becomes date|call|band|mode|sent|msgOut|received|msgIn|points, so field 5 is
        ' the outgoing serial that the serial test reads.
        Dim rows As New List(Of String)
        Dim conn = CreateConnection(strConnectCommand)
        conn.Open()
        ' Ordering by qDate gives the minute-apart order that LogQso makes. A QSO imported with no
        ' date reads back as 1899-12-30 00:00, so it comes first.
        Dim rs = ExecuteReader("SELECT * FROM qsos ORDER BY qDate", conn)
        While rs.Read()
            ' The invariant culture keeps the date text the same under any locale, so expected
            ' strings compare exactly.
            rows.Add(String.Join("|", GetValueOrDefault(Of Date)(rs, "qDate").ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture), rs("qCallsign"), rs("qBand"), rs("qMode"),
                                 rs("qSent"), rs("qMsgOut"), rs("qReceived"), rs("qMsgIn"), rs("qPoints")))
        End While
        conn.Close()
        Return rows
    End Function

    ''' <summary>
    ''' One station and three QSOs on 80, 20 and 40 take serials 001 to 003. That leaves 004 as the
    ''' next serial the round-trip tests expect.
    ''' </summary>
    Private Sub LogThree()
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        LogQso("SM5AB", "FN3", "20", "SSB")
        LogQso("DL1ZZ", "017", "40")
    End Sub

    <Fact>
    Public Sub ScoreIsPointsTimesDistinctMemberCalls()
        ' Worked example: MI12 twice (on 80 and 40, so not a duplicate) and fn3 score 10 each, and
        ' 005 scores 1, for 31 points. The distinct 10-point calls are OH2XY and SM5AB, so there
        ' are 2 multipliers and a score of 31 × 2 = 62.
        SaveStation("OH1AB")
        LogQso("OH2XY", "MI12")
        LogQso("OH2XY", "MI12", "40")
        LogQso("OH3ZZ", "005")
        LogQso("SM5AB", "fn3")
        Assert.Equal(3, Count("qPoints=10"))
        ' Read in order: 4 QSOs, 1 one-point QSO, 3 ten-point QSOs, 31 points, 2 multipliers and a
        ' score of 62.
        Assert.Equal({"4", "1", "3", "31", "2", "62"}, {Frm.Label23.Text, Frm.Label24.Text, Frm.Label25.Text, Frm.Label26.Text, Frm.Label27.Text, Frm.Label22.Text})
    End Sub

    <Fact>
    Public Sub SerialsStepOnAndAnEditKeepsTheNext()
        LogThree()
        ' Row 2 of the grid is the OH2XY QSO, as the count below confirms; the double click loads
        ' it into the entry fields for an edit.
        Raise(Frm.DataGridView1, "OnCellDoubleClick", New DataGridViewCellEventArgs(1, 2))
        Frm.TextBox2.Text = "MI13"
        Using New Dialogs()
            Frm.Button1.PerformClick()
        End Using
        ' The edit changes the received message but keeps the QSO's own serial, 001.
        Assert.Equal(1, Count("qCallsign='OH2XY' AND qMsgIn='MI13' AND qMsgOut='001'"))
        ' An edit does not take a serial, so the next one offered is still 004.
        Assert.Equal("004", Frm.TextBox3.Text)
        LogQso("OH4A", "5")
        ' The new QSO takes 004, so serials run 001 to 004 in time order with no gap or repeat.
        Assert.Equal({"001", "002", "003", "004"}, Qsos().Select(Function(q) q.Split("|"c)(5)))
    End Sub

    <Fact>
    Public Sub DuplicateIsSameCallModeAndBand()
        SaveStation("OH1AB")
        ' The same call on a second mode (80 SSB) and then on a second band (40 CW) are both new;
        ' only a repeat of call, band and mode is refused.
        Assert.Empty(LogQso("OH2XY", "MI12"))
        Assert.Empty(LogQso("OH2XY", "MI12", "80", "SSB"))
        Assert.Empty(LogQso("OH2XY", "MI12", "40"))
        Assert.Equal({"Duplicate: Duplicate QSO"}, LogQso("OH2XY", "MI12"))
        ' Turning the edited row into CW would copy an existing call, band and mode. The save is
        ' refused and the SSB row is left as it was.
        Raise(Frm.DataGridView1, "OnCellDoubleClick", New DataGridViewCellEventArgs(1, 1))
        Frm.CboMode.Text = "CW"
        Using d As New Dialogs()
            Frm.Button1.PerformClick()
            Assert.Equal({"Duplicate: Duplicate QSO"}, d.Shown)
        End Using
        Assert.Equal(1, Count("qMode='SSB'"))
        ' 7000 kHz reads as band 40. The second line repeats the call, band and mode of the first
        ' and is dropped, while the SSB line is kept.
        File.WriteAllLines(Folder & "dupe.cbr", {"CALLSIGN: OH7CB", "QSO: 7000 CW 2026-12-14 0905 OH7CB 599 011 OH2XY 599 MI12",
            "QSO: 7000 CW 2026-12-14 0906 OH7CB 599 012 OH2XY 599 MI12", "QSO: 7000 SSB 2026-12-14 0907 OH7CB 59 013 OH2XY 59 MI12"})
        ChooseFile(Frm.OpenNewCabrilloLogToolStripMenuItem, Folder & "dupe.cbr")
        ' Only the two file QSOs remain, so opening a Cabrillo log replaces the rows logged
        ' before. 011 and 013 land in msgOut, and MI12 scores 10.
        Assert.Equal({"2026-12-14 09:05|OH2XY|40|CW|599|011|599|MI12|10", "2026-12-14 09:07|OH2XY|40|SSB|59|013|59|MI12|10"}, Qsos())
    End Sub

    <Fact>
    Public Sub CabrilloRoundTripKeepsEveryQso()
        LogThree()
        Dim written = Qsos()
        ChooseFile(Frm.WriteCabrilloLogToolStripMenuItem, Folder & "trip.cbr")
        ' Clearing the callsign shows that the reopened file's header, not the form, supplies
        ' OH1AB.
        Frm.TextBox4.Text = ""
        ChooseFile(Frm.OpenNewCabrilloLogToolStripMenuItem, Folder & "trip.cbr")
        ' Every field of every row, down to the minute, survives the write and the read.
        Assert.Equal(written, Qsos())
        Assert.Equal("OH1AB", Frm.TextBox4.Text)
        ' Reading the log back leaves the next serial at 004, after the three serials read.
        Assert.Equal("004", Frm.TextBox3.Text)
    End Sub

    <Fact>
    Public Sub AdifRoundTripKeepsEveryQso()
        LogThree()
        Dim written = Qsos()
        ChooseFile(Frm.WriteADIFFileToolStripMenuItem, Folder & "trip.adi")
        ' Unlike the Cabrillo test, no callsign is cleared here; only the rows and the next serial
        ' are checked.
        ChooseFile(Frm.OpenADIFLogToolStripMenuItem, Folder & "trip.adi")
        Assert.Equal(written, Qsos())
        Assert.Equal("004", Frm.TextBox3.Text)
    End Sub

    ''' <summary>
    ''' The contest's own database, where submitted logs are scored: rows get their save time,
    ''' a log scores its points times its distinct 10-point calls, a station log loads for its
    ''' callers, and a lookup on a connection that the caller keeps open does not hold the file.
    ''' </summary>
    <Fact>
    Public Sub ContestDatabaseScoresAndLoadsStationLogs()
        ' The global connection string is swapped for this test and restored in Finally, so a
        ' failing assertion cannot leave later code pointed at the contest file.
        Dim strOld = strConnectCommand
        CreateNewAccessDatabase(Folder & "contest.mdb", strProvider)
        ' Every helper that reads strConnectCommand (UpdateWithSQL, FcnGetValue and the scoring
        ' calls) now works on the new file.
        strConnectCommand = strProvider & "Data Source=" & Folder & "contest.mdb"
        Try
            ' Builds the contest tables, Logs and Qsos among them, in the empty file.
            subCreateBELSATRODatabase()
            UpdateWithSQL("INSERT INTO Logs (lCallsign, lHandAdded) VALUES ('OH1AB', 0)")
            ' These are the same four QSOs as in the logging score test: 10, 10, 1 and 10 points.
            For Each q In {"'OH2XY', 80, 'MI12', '001', 10", "'OH2XY', 40, 'MI12', '002', 10", "'OH3ZZ', 80, '005', '003', 1", "'SM5AB', 80, 'FN3', '004', 10"}
                UpdateWithSQL("INSERT INTO Qsos (qStation, qLogKey, qMode, qCallsign, qBand, qMessageIn, qMessageOut, qPoint) VALUES ('OH1AB', 'OH1AB', 'CW', " & q & ")")
            Next
            ' The insert gives no savetime, yet the row carries one from within the last minute.
            Assert.InRange(FcnGetValue(Of Date)("SELECT savetime FROM Qsos"), Date.Now.AddMinutes(-1), Date.Now)
            ' Reads multipliers, points and total as one comma list, for example 2,31,62.
            Dim score = Function() FcnGetValue(Of String)("SELECT lMultiplayers || ',' || lPoints || ',' || lScoreTotal FROM Logs")
            ReCalculatePoints("OH1AB")
            ' The distinct 10-point calls OH2XY and SM5AB give 2 multipliers, and 31 points times
            ' 2 is 62.
            Assert.Equal("2,31,62", score())
            ' Zeroing the derived columns first shows that the SWL recalculation computes them
            ' again rather than keeping the earlier values.
            UpdateWithSQL("UPDATE Logs SET lMultiplayers = 0, lScoreTotal = 0")
            ReCalculatePointsSWL("OH1AB")
            Assert.Equal("2,31,62", score())
            ReadStationLog("OH1AB")
            ' The shared station log is filled from the contest file: 4 QSOs and 31 points.
            Assert.Equal({"OH1AB", "4", "31"}, {BasNavy.ClsSationLog.lCallsign, CStr(BasNavy.ClsSationLog.lQsos()), CStr(BasNavy.ClsSationLog.lPoints())})
            Dim log As New ClsSationLog With {.lCallsign = "OH1AB"}
            log.ReadStationLog()
            ' Read through an instance, the same log reports 31 points and 3 multipliers.
            Assert.Equal({31, 3}, {log.lPoints, log.lmultiplayers})
            ' A style name with no row draws nothing.
            Using bmp As New Drawing.Bitmap(100, 20), g = Drawing.Graphics.FromImage(bmp)
                ' FcnReadStyle hands back the same Graphics object it was given.
                Assert.Same(g, New ClsStyle().FcnReadStyle("Callsign", "OH1AB", g))
            End Using
            Using conn = CreateConnection(strConnectCommand)
                conn.Open()
                ' This connection stays open while the update and the read below run through their
                ' own calls. Both see the new value, so the open lookup does not lock the file.
                Assert.Equal("OH1AB", GetDataRowWithSQLWithConnection(conn, "SELECT lCallsign FROM Logs"))
                UpdateWithSQL("UPDATE Logs SET lEmail = 'oh1ab@example.com'")
                Assert.Equal("oh1ab@example.com", FcnGetValue(Of String)("SELECT lEmail FROM Logs"))
            End Using
        Finally
            strConnectCommand = strOld
        End Try
    End Sub

    <Fact>
    Public Sub ImportKeepsQsosWithFieldsMissing()
        SaveStation("OH1AB")
        File.WriteAllLines(Folder & "short.cbr", {"CALLSIGN: OH7CB", "QSO: 7000 CW 2026-12-14 0905 OH7CB 599 011 OH2XY 599"})
        ChooseFile(Frm.OpenNewCabrilloLogToolStripMenuItem, Folder & "short.cbr")
        ' A line without the received message is still stored, with an empty msgIn and 1 point.
        Assert.Equal({"2026-12-14 09:05|OH2XY|40|CW|599|011|599||1"}, Qsos())
        ' The first record has date, time, band and mode but no message. The second has no date or
        ' time but does have a received message.
        File.WriteAllText(Folder & "short.adi", "<EOH>" & vbLf & "<CALL:5>OH3ZZ <QSO_DATE:8>20261214 <TIME_ON:4>0910 <BAND:3>20m <MODE:3>SSB <EOR>" & vbLf &
                          "<CALL:5>SM5AB <BAND:3>40m <MODE:2>CW <SRX_STRING:3>MI5 <EOR>" & vbLf)
        ChooseFile(Frm.OpenADIFLogToolStripMenuItem, Folder & "short.adi")
        ' The dateless SM5AB row sorts first. MI5 scores 10, a missing message scores 1, and 20m
        ' and 40m become bands 20 and 40.
        Assert.Equal({"1899-12-30 00:00|SM5AB|40|CW||||MI5|10", "2026-12-14 09:10|OH3ZZ|20|SSB|||||1"}, Qsos())
        ' The grid shows exactly the two imported rows once the new-row placeholder is left out.
        Assert.Equal(2, Frm.DataGridView1.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        ' A QSO line too short to read is reported, not passed over in silence.
        File.WriteAllLines(Folder & "shorter.cbr", {"CALLSIGN: OH7CB", "QSO: 7000 CW 2026-12-14 0905 OH7CB 599"})
        ' ChooseFile returns the message boxes shown, and the cut-off line gives exactly one.
        Assert.Single(ChooseFile(Frm.OpenNewCabrilloLogToolStripMenuItem, Folder & "shorter.cbr"))
    End Sub

End Class

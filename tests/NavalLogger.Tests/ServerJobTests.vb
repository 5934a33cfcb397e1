Imports zalsalio

''' <summary>
''' The jobs that reach the contest server: its stand-in database is made from stubs/server.sql,
''' with a contest window from yesterday to tomorrow and E-Logs allowed.
''' </summary>
Public Class ServerJobTests
    Inherits ProgramTest

    Public Sub New()
        ' Passing True makes the base class start against the contest server's database instead of
        ' offline.
        MyBase.New(True)
    End Sub

    ''' <summary>
    ''' A new form reads the saved state again, as a restart would. Its timer is stopped at once so
    ''' only Ticks fires the first-tick checks, and the form is not shown.
    ''' </summary>
    Private Sub Restart()
        Frm.Dispose()
        Frm = New FrmLogo()
        Frm.Timer1.Stop()
    End Sub

    ''' <summary>
    ''' The given answers go to the prompts in order, and the list of message boxes shown while the
    ''' timer ran is returned.
    ''' </summary>
    Private Function Ticks(ParamArray answers As DialogResult()) As List(Of String)
        Using d As New Dialogs(answers)
            Frm.Timer1.Start()
            Dialogs.Pump(3)
            Frm.Timer1.Stop()
            Return d.Shown
        End Using
    End Function

    Private Function SendLog(ByVal item As ToolStripMenuItem) As List(Of String)
        Using d As New Dialogs()
            item.PerformClick()
            Return d.Shown
        End Using
    End Function

    ''' <summary>
    ''' Returns one ELogs row as class, band, mode, member status, 1-point and 10-point counts,
    ''' points, multipliers, QSO count and check-log flag.
    ''' </summary>
    Private Shared Function ELog(ByVal strCall As String) As String
        Return CStr(ServerValue("SELECT lClass || ',' || lOpBand || ',' || lOpMode || ',' || lMember || ',' || l1points || ',' || l10points || ',' || lPoints || ',' || lMultiplayers || ',' || lQsos || ',' || lCheckLog FROM ELogs WHERE lCallsign='" & strCall & "'"))
    End Function

    <Fact>
    Public Sub MemberListIsReadFromTheServer()
        SaveStation("OH1AB")
        ' The member-list item is offered only with a server, as the offline restart in the window
        ' test shows.
        Assert.True(Frm.UpdateMemberlistToolStripMenuItem.Available)
        Using d As New Dialogs()
            Frm.UpdateMemberlistToolStripMenuItem.PerformClick()
            Assert.Equal({"Update: Updated successfull!" & vbLf}, d.Shown)
        End Using
        Assert.Equal(5, FcnGetValue(Of Integer)("SELECT COUNT(*) FROM members"))
        ' The update also leaves a logpage row naming the program, the station and the user.
        Assert.Equal("Naval Logger OH1AB/" & Environment.UserName, ServerValue("SELECT Callsign FROM logpage"))
        ' Today's date is stored as the member list date, which the first-tick check compares with
        ' the server's date.
        Assert.Equal(Date.Today, FcnGetValue(Of Date)("SELECT membersupdated FROM preferences"))
        Frm.TextBox1.Text = "OH1AA"
        ' A member's references are listed one per line in no set order, hence the sort.
        Assert.Equal({"FN101", "FN102"}, Frm.Label37.Text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).OrderBy(Function(r) r))
        Assert.Equal("Name found: Aarne", Frm.Label39.Text)
        LogQso("OH1AA", "FN101")
        SendLog(Frm.ContestLogToolStripMenuItem1)
        ' A QSO sent with a member's call and one of its references is marked as confirmed on the
        ' server.
        Assert.Equal(1L, ServerValue("SELECT qConf FROM EQsos WHERE qCallsign='OH1AA'"))
        ' An update that cannot reach the server keeps the members read before.
        SetServer(False)
        Using New Dialogs()
            Frm.UpdateMemberlistToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal(5, FcnGetValue(Of Integer)("SELECT COUNT(*) FROM members"))
    End Sub

    <Fact>
    Public Sub FirstTickOffersTheMemberListUntilItIsCurrent()
        ' An empty member list makes the first tick ask; answering Yes fetches the list and
        ' reports success.
        Assert.Equal({"Update Memberlist: Memberlist needs updating!", "Update: Updated successfull!" & vbLf}, Ticks(DialogResult.Yes))
        Assert.Equal(5, FcnGetValue(Of Integer)("SELECT COUNT(*) FROM members"))
        Restart()
        ' After the update the list is current, so a restart asks nothing.
        Assert.Empty(Ticks())
        ' The server's list date moves to the start of tomorrow, later than the local date, so the
        ' next restart asks again. Answering No leaves only the prompt.
        ServerValue("UPDATE ContestParameters SET membersupdated = datetime('now', 'localtime', '+1 day', 'start of day')")
        Restart()
        Assert.Equal({"Update Memberlist: Memberlist needs updating!"}, Ticks(DialogResult.No))
    End Sub

    <Fact>
    Public Sub ContestWindowAndDeadlineSetTheStart()
        ' The server's contest window runs from yesterday to tomorrow, so real time is on and
        ' E-log sending is enabled.
        Assert.True(Frm.ChkRealTime.Checked)
        Assert.True(Frm.SendLogDirectAsELogToolStripMenuItem.Enabled)
        ' A window and a deadline in the past turn both of these off.
        ServerValue("UPDATE ContestParameters SET [Begin] = datetime('now', 'localtime', '-3 days'), Ending = datetime('now', 'localtime', '-2 days'), Dedline = datetime('now', 'localtime', '-1 hour')")
        Restart()
        Assert.False(Frm.ChkRealTime.Checked)
        Assert.False(Frm.SendLogDirectAsELogToolStripMenuItem.Enabled)
        ' A deadline still ahead is not enough when Allowelog is 0.
        ServerValue("UPDATE ContestParameters SET Dedline = datetime('now', 'localtime', '+1 day'), Allowelog = 0")
        Restart()
        Assert.False(Frm.SendLogDirectAsELogToolStripMenuItem.Enabled)
        ' Offline, the server menu items are hidden, not just disabled.
        SetServer(False)
        Restart()
        Assert.False(Frm.UpdateMemberlistToolStripMenuItem.Available)
        Assert.False(Frm.SendLogDirectAsELogToolStripMenuItem.Available)
    End Sub

    <Fact>
    Public Sub ContestLogAndCheckLogLandOnTheServer()
        ' The address is typed before SaveStation, which leaves TextBox7 as it is. A quote in the
        ' address and in the name must then reach the server unchanged.
        Frm.TextBox7.Text = "1 O'Brien Street"
        SaveStation("OH1AB")
        Parameters.parName = "John O'Brien"
        LogQso("OH2XY", "MI12")
        LogQso("OH3ZZ", "005", "40", "SSB")
        Assert.Equal({"E-log: E-Log Updated Successfull!" & vbLf}, SendLog(Frm.ContestLogToolStripMenuItem1))
        ' MI12 scores 10 and 005 scores 1, giving 11 points, one multiplier and two QSOs, on two
        ' bands and two modes, for a non-member.
        Assert.Equal("F,All Band,Mixed,Non Naval Station,1,1,11,1,2,0", ELog("OH1AB"))
        Assert.Equal("John O'Brien|1 O'Brien Street", ServerValue("SELECT lName || '|' || lAddress FROM ELogs WHERE lCallsign='OH1AB'"))
        Assert.Equal(2L, ServerValue("SELECT COUNT(*) FROM EQsos WHERE qLogKey='OH1AB' AND qStation='OH1AB'"))
        ' The first QSO arrives with serial 001, band 80 and mode CW.
        Assert.Equal(1L, ServerValue("SELECT COUNT(*) FROM EQsos WHERE qCallsign='OH2XY' AND qMessageIn='MI12' AND qMessageOut='001' AND qBand=80 AND qMode='CW'"))
        Assert.Equal({"E-log: E-Log Updated Successfull!" & vbLf}, SendLog(Frm.ForCheckLogOnlyToolStripMenuItem))
        ' Sending as a check log sets the flag to 1 and keeps the other figures.
        Assert.Equal("F,All Band,Mixed,Non Naval Station,1,1,11,1,2,1", ELog("OH1AB"))
        ' The second send replaces the QSOs rather than adding a second copy.
        Assert.Equal(2L, ServerValue("SELECT COUNT(*) FROM EQsos"))
    End Sub

    <Fact>
    Public Sub ClassFollowsMemberStatusModesAndOperators()
        Using New Dialogs()
            Frm.UpdateMemberlistToolStripMenuItem.PerformClick()
        End Using
        ' With the member list loaded, OH1AA with reference FN101 counts as a member station.
        SaveStation("OH1AA", "FN101")
        LogQso("OH2XY", "MI12")
        LogQso("OH3ZZ", "005")
        SendLog(Frm.ContestLogToolStripMenuItem1)
        ' Two CW QSOs on 80 give class B.
        Assert.StartsWith("B,Single Band,CW,Naval Station,", ELog("OH1AA"))
        LogQso("OH4AA", "006", "40", "SSB")
        SendLog(Frm.ContestLogToolStripMenuItem1)
        ' Adding SSB on 40 makes the log all band and mixed, class A.
        Assert.StartsWith("A,All Band,Mixed,", ELog("OH1AA"))
        ' Removing the CW rows from the local log leaves one SSB QSO on 40, class C. Each send
        ' classifies the log as it stands at that moment.
        UpdateWithSQL("DELETE FROM qsos WHERE qMode='CW'")
        SendLog(Frm.ContestLogToolStripMenuItem1)
        Assert.StartsWith("C,Single Band,SSB,", ELog("OH1AA"))
        ' Two operators in the parameters give class E.
        Parameters.parOperators = "OH1AA OH2BB"
        SendLog(Frm.ContestLogToolStripMenuItem1)
        Assert.StartsWith("E,", ELog("OH1AA"))
    End Sub

    <Fact>
    Public Sub LogIsRefusedWithoutEmailOrWithQsosOutsideTheContest()
        SaveStation("OH1AB")
        ' Five days back lies before the contest window, which starts yesterday.
        Frm.DateTimePicker1.Value = Date.UtcNow.AddDays(-5)
        Frm.TextBox1.Text = "OH2XY"
        Frm.TextBox2.Text = "MI12"
        Frm.Button1.PerformClick()
        ' Both kinds of send check QSO times first, and nothing reaches the server.
        Assert.Equal({"Check again: Some Qsos times outside of Contest, Check Your Qsos"}, SendLog(Frm.ContestLogToolStripMenuItem1))
        Assert.Equal({"Check again: Some Qsos times outside of Contest, Check Your Qsos"}, SendLog(Frm.ForCheckLogOnlyToolStripMenuItem))
        Assert.Equal(0L, ServerValue("SELECT COUNT(*) FROM ELogs"))
        ' With Allowtest set, the same out-of-window log is accepted.
        ServerValue("UPDATE ContestParameters SET Allowtest = -1")
        Assert.Equal({"E-log: E-Log Updated Successfull!" & vbLf}, SendLog(Frm.ContestLogToolStripMenuItem1))
        ' A malformed email stops a check-log send, and the earlier contest send keeps its flag at
        ' 0.
        Parameters.parEmail = "john.example.com"
        Assert.Equal({"Missing E-Mail address: Verify your email address in the parameters"}, SendLog(Frm.ForCheckLogOnlyToolStripMenuItem))
        Assert.Equal(0L, ServerValue("SELECT COUNT(*) FROM ELogs WHERE lCheckLog=1"))
    End Sub

End Class

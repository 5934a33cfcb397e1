Imports zalsalio

''' <summary>
''' The SWL jobs that reach the contest server (its stand-in database from stubs/server.sql).
''' </summary>
Public Class SwlServerTests
    Inherits SwlTest

    Public Sub New()
        ' True has the base build a fresh server database from server.sql.
        MyBase.New(True)
    End Sub

    ''' <summary>
    ''' Clicks the item with every box answered OK; returns each box's caption and text.
    ''' </summary>
    Private Function SendLog(ByVal item As ToolStripMenuItem) As List(Of String)
        Using d As New Dialogs()
            item.PerformClick()
            Return d.Shown
        End Using
    End Function

    <Fact>
    Public Sub MemberListIsReadFromTheServer()
        Using d As New Dialogs(DialogResult.Yes)
            ' The timer's first tick raises the member-list prompt, answered Yes, while Pump(3)
            ' runs the message loop.
            Frm.Timer1.Start()
            Dialogs.Pump(3)
            Frm.Timer1.Stop()
            Assert.Equal({"Update Memberlist: Memberlist needs updating!", "Update: Updated successfull!" & vbLf}, d.Shown)
        End Using
        ' Five server members are now local, and today is stored as the update date.
        Assert.Equal(5, FcnGetValue(Of Integer)("SELECT COUNT(*) FROM members"))
        Assert.Equal(Date.Today, FcnGetValue(Of Date)("SELECT membersupdated FROM preferences"))
        Using New Dialogs()
            Frm.UpdateMemberlistToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal(2L, ServerValue("SELECT COUNT(*) FROM logpage"))
        Frm.TextBox10.Text = "DL2BB"
        Assert.Equal("MF201" & vbCrLf, Frm.Label15.Text)
    End Sub

    <Fact>
    Public Sub ContestLogAndCheckLogLandOnTheServer()
        SaveStation("OH2SWL")
        ' Apostrophes in name and address must reach the server intact, as checked below.
        Parameters.parName = "Sam O'Brien"
        Parameters.parAddress = "1 O'Brien Street"
        LogQso("OH1AA", "MI12", "OH3BB", "005")
        LogQso("OH4CC", "006", "OH3BB", "RN7")
        ' The QSO times lie outside the server's contest window, so the log is refused and ELogs
        ' stays empty.
        Assert.Equal({"Check again: Some Qsos times outside of Contest, Check Your Qsos"}, SendLog(Frm.ContestLogToolStripMenuItem1))
        Assert.Equal(0L, ServerValue("SELECT COUNT(*) FROM ELogs"))
        ServerValue("UPDATE ContestParameters SET Allowtest = -1")
        Assert.Equal({"E-log: E-Log Updated Successfull!" & vbLf}, SendLog(Frm.ContestLogToolStripMenuItem1))
        Dim strLog = "SELECT lClass || ',' || lOpBand || ',' || lOpMode || ',' || lMember || ',' || lPoints || ',' || lMultiplayers || ',' || lQsos || ',' || lCheckLog FROM ELogs WHERE lCallsign='OH2SWL'"
        ' 20 points are 10 per QSO (MI12 and RN7 are member style); the 2 multipliers are OH1AA
        ' MI12 and OH3BB RN7; then 2 QSOs and check-log flag 0.
        Assert.Equal("D,Single Band,CW,SWL Station,20,2,2,0", ServerValue(strLog))
        Assert.Equal("Sam O'Brien|1 O'Brien Street", ServerValue("SELECT lName || '|' || lAddress FROM ELogs WHERE lCallsign='OH2SWL'"))
        Assert.Equal(1L, ServerValue("SELECT COUNT(*) FROM EQsos WHERE qLogKey='OH2SWL' AND qStation='OH1AA' AND qCallsign='OH3BB' AND qMessageOut='MI12' AND qMessageIn='005'"))
        ' Sending again as check log only sets the flag to 1 and leaves EQsos at two rows, not
        ' four.
        Assert.Equal({"E-log: E-Log Updated Successfull!" & vbLf}, SendLog(Frm.ForCheckLogOnlyToolStripMenuItem))
        Assert.Equal("D,Single Band,CW,SWL Station,20,2,2,1", ServerValue(strLog))
        Assert.Equal(2L, ServerValue("SELECT COUNT(*) FROM EQsos"))
    End Sub

End Class

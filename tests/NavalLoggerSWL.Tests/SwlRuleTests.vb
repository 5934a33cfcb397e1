Imports zalsalio

''' <summary>
''' The SWL rules the jobs rest on: points, duplicates, multipliers, the Cabrillo round trip.
''' </summary>
Public Class SwlRuleTests
    Inherits SwlTest

    ''' <summary>
    ''' MI12 or lower-case rn7 on either side makes a QSO worth 10; a plain serial like 001 does
    ''' not.
    ''' </summary>
    <Fact>
    Public Sub PointsAreTenWhenEitherMessageIsMemberStyle()
        Assert.Equal(10, FcnPointsSWL("MI12", "001"))
        Assert.Equal(10, FcnPointsSWL("001", "rn7"))
        Assert.Equal(10, FcnPointsSWL("YO44", "CA1"))
        ' XX9 is not member style, so neither side qualifies and the QSO gets 1.
        Assert.Equal(1, FcnPointsSWL("001", "XX9"))
        ' A blank message still scores here; SubSaveQso sets such a QSO to 0.
        Assert.Equal(10, FcnPointsSWL("MI12", ""))
        Assert.Equal(1, FcnPointsSWL("", ""))
    End Sub

    <Fact>
    Public Sub DuplicateIsSameStationsModeAndBand()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "005")
        ' Fills the fields the duplicate check reads, then calls the form's FcnIsItDupe by
        ' reflection.
        Dim dupe = Function(c1 As String, c2 As String, mode As String, band As String)
                       Frm.TextBox1.Text = c1 : Frm.TextBox10.Text = c2 : Frm.CboMode.Text = mode : Frm.CboBand.Text = band
                       Return CBool(Invoke("FcnIsItDupe"))
                   End Function
        ' Only an exact match of station 1, station 2, mode and band is a dupe; changing any one
        ' of them, or swapping the stations, clears it.
        Assert.True(dupe("OH1AA", "OH3BB", "CW", "80"))
        Assert.False(dupe("OH1AA", "OH3BB", "SSB", "80"))
        Assert.False(dupe("OH1AA", "OH3BB", "CW", "40"))
        Assert.False(dupe("OH1AA", "OH4CC", "CW", "80"))
        Assert.False(dupe("OH3BB", "OH1AA", "CW", "80"))
    End Sub

    <Fact>
    Public Sub MultipliersAreDistinctCallsignAndMemberMessagePairsOfBothStations()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "005")
        LogQso("OH1AA", "MI12", "OH4CC", "RN7", "40")
        LogQso("OH1AA", "MI13", "OH5DD", "", "20")
        LogQso("OH6EE", "001", "OH7FF", "002")
        ' OH1AA MI12, heard twice, counts once; OH1AA MI13 and OH4CC RN7 make three, while serials
        ' and the blank message add none.
        Assert.Equal(3, FcnCountSWLMultiplayers())
        Assert.Equal({"OH1AA MI12", "OH1AA MI13", "OH4CC RN7"}, Multiplayers.Select(Function(m) m.Callsign & " " & m.Navalid).OrderBy(Function(p) p))
    End Sub

    <Fact>
    Public Sub CabrilloWrittenThenOpenedGivesSameQsos()
        SaveStation("OH2SWL")
        LogQso("OH1AA", "MI12", "OH3BB", "RN7")
        LogQso("OH5DD", "123", "OH6EE", "456", "40", "SSB")
        ' Renders the grid as one string: for each row, date and station 1, then the other columns
        ' joined by commas; rows are joined by |.
        Dim rows = Function() String.Join("|", GridColumn("Date").Zip(GridColumn("Station 1"), Function(a, b) a & b).Zip(Frm.DataGridView1.Rows.Cast(Of DataGridViewRow),
            Function(a, r) a & String.Concat({"Band", "Mode", "Report1", "Msg1", "Station 2", "Report2", "Msg2", "Points"}.Select(Function(c) "," & CStr(r.Cells(c).Value)))))
        Dim before = rows()
        Frm.WriteQSOToTextFile2(Folder & "trip.cbr")
        ' Reopens the written file through the menu's open dialog; grid and station field must
        ' come back unchanged.
        ChooseFile(Frm.OpenNewCabrilloLogToolStripMenuItem, Folder & "trip.cbr")
        Assert.Equal(before, rows())
        Assert.Equal("OH2SWL", Frm.TextBox4.Text)
    End Sub

End Class

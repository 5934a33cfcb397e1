Imports zalsalio

''' <summary>
''' Checks the scoring, SQL date and Cabrillo date helpers directly, with no form or database.
''' </summary>
Public Class RulesTests

    <Fact>
    Public Sub MemberStyleMessageScoresTenOthersOne()
        ' Letters followed by digits score 10 whatever the case; a serial or an empty message
        ' scores 1.
        Assert.Equal(10, FcnPoints("mi123"))
        Assert.Equal(10, FcnPoints("YO7"))
        Assert.Equal(1, FcnPoints("001"))
        Assert.Equal(1, FcnPoints(""))
    End Sub

    <Fact>
    Public Sub SqlDateLiteralKeepsItsFormForAnyValue()
        Assert.Equal("#2026/12/05#", FcnSQLPvm(New Date(2026, 12, 5, 9, 30, 0)))
        ' The time of day is dropped, and Nothing or non-date text gives 1900/01/01.
        Assert.Equal("#1900/01/01#", FcnSQLPvm(Nothing))
        Assert.Equal("#1900/01/01#", FcnSQLPvm("no date"))
    End Sub

    <Fact>
    Public Sub CabrilloDateAndTimeBecomeOneDate()
        Assert.Equal(New DateTime(2026, 12, 15, 9, 5, 0), ConDate("2026-12-15", "0905"))
    End Sub

End Class


Imports zalsalio

''' <summary>
''' The E-Log checker's code, which no menu of the programs reaches: it reads the logs sent to the
''' contest server's ELogs and EQsos into its own database (made by subCreateBELSATRODatabase).
''' </summary>
Public Class ELogCheckerTests
    Inherits ProgramTest

    Public Sub New()
        MyBase.New(True)
    End Sub

    <Fact>
    Public Sub ELogIsSavedScoredAndClassedAndMarkedReadOnlyOnceItsQsosRead()
        strReadedFolder = Folder
        CreateNewAccessDatabase(Folder & "checker.mdb", strProvider, True)
        strConnectCommand = strProvider & "Data Source=" & Folder & "checker.mdb"
        subCreateBELSATRODatabase()
        GetAllClubs()
        ServerValue("INSERT INTO ELogs (lCallsign, lClass, lName, lAddress, lOperators, lEmail) VALUES ('OH7CB', 'A', 'Pat O''Brien', '1 O''Brien Street', 'OH7CB OH8CD', 'pat@example.com')")
        For Each strQso In {"'OH2XY', 'MI12', NULL", "'OH3ZZ', 'O''BRIEN', '2026-12-14 09:02:00'"}
            ServerValue("INSERT INTO EQsos (qWdate, qUtc, qStation, qMode, qMessageOut, qRVD, qSND, qBand, qLogKey, qCallsign, qMessageIn, qDate) VALUES ('2026-12-14', '0901', 'OH7CB', 'CW', 'MI77', '599', '599', 40, 'OH7CB', " & strQso & ")")
        Next
        ' A QSO that can't be read keeps the whole log unread.
        Using New Dialogs()
            ReadSQLLogs()
        End Using
        Assert.Equal(0L, ServerValue("SELECT readed FROM ELogs"))
        ServerValue("UPDATE EQsos SET qDate='2026-12-14 09:01:00' WHERE qDate IS NULL")
        Using New Dialogs()
            ReadSQLLogs()
        End Using
        Assert.Equal(1L, ServerValue("SELECT readed FROM ELogs"))
        ' Two operators make a multi-operator entry (class E).
        Assert.Equal("Pat O'Brien|1 O'Brien Street|E|Naval Station|11|2", FcnGetValue(Of String)("SELECT lName || '|' || lAddress || '|' || lClass || '|' || lMember || '|' || lPoints || '|' || lQsos FROM Logs"))
        Assert.Equal(1, FcnGetValue(Of Integer)("SELECT COUNT(*) FROM Qsos WHERE qCallsign='OH3ZZ' AND qMessageIn='O''BRIEN' AND qDate='2026-12-14 09:02:00'"))
    End Sub

End Class

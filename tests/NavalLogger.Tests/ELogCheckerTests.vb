Imports System.Drawing
Imports zalsalio

''' <summary>
''' The E-Log checker's code, which no menu of the programs reaches: its own database (made by
''' subCreateBELSATRODatabase) and the contest server's ELogs and EQsos.
''' </summary>
Public Class ELogCheckerTests
    Inherits ProgramTest

    Public Sub New()
        MyBase.New(True)
    End Sub

    <Fact>
    Public Sub StoredLogIsScoredAndAStyleWithoutRowDrawsNothing()
        CreateNewAccessDatabase(Folder & "E-Logs.mdb", strProvider, True)
        strConnectCommand = strProvider & "Data Source=" & Folder & "E-Logs.mdb"
        subCreateBELSATRODatabase()
        ' The stand-in refuses Logs' DEFAULT Now(): Logs gets the columns the log reader takes.
        UpdateWithSQL("CREATE TABLE Logs (lCallsign, lAddress, lAssisted, lBand, lClass, lOperator, lName, lOperators, lPower, lMode, lEmail, lFilename, lEl, l1points, l10points, lReference)")
        UpdateWithSQL("INSERT INTO Logs (lCallsign) VALUES ('OH1AB')")
        UpdateWithSQL("INSERT INTO Qsos (qStation, qLogKey, qCallsign, qMessageIn, qMessageOut, qBand, qMode) VALUES ('OH1AB', 'OH1AB', 'OH2XY', 'MI12', '001', 80, 'CW')")
        UpdateWithSQL("INSERT INTO Qsos (qStation, qLogKey, qCallsign, qMessageIn, qMessageOut, qBand, qMode) VALUES ('OH1AB', 'OH1AB', 'OH3ZZ', '005', '002', 80, 'CW')")
        Dim log As New ClsSationLog With {.lCallsign = "OH1AB"}
        log.ReadStationLog()
        Assert.Equal({11, 1}, {log.lPoints, log.lmultiplayers})
        Using bmp As New Bitmap(100, 20), g = Graphics.FromImage(bmp)
            Assert.Same(g, New ClsStyle().FcnReadStyle("Callsign", "OH1AB", g))
        End Using
    End Sub

    <Fact>
    Public Sub ELogWhoseQsosCannotBeReadStaysUnread()
        strReadedFolder = Folder
        ServerValue("INSERT INTO ELogs (lCallsign, lClass, lEmail) VALUES ('OH1AB', 'A', 'john@example.com')")
        ServerValue("INSERT INTO EQsos (qWdate, qUtc, qDate, qStation, qMode, qCallsign, qMessageIn, qMessageOut, qRVD, qSND, qBand, qLogKey) VALUES ('15.12.2026', '1200', NULL, 'OH1AB', 'CW', 'OH2XY', 'MI12', '001', '599', '599', 80, 'OH1AB')")
        Using New Dialogs()
            ReadSQLLogs()
        End Using
        Assert.Equal(0L, ServerValue("SELECT readed FROM ELogs"))
        ServerValue("UPDATE EQsos SET qDate='2026-12-15 12:00:00'")
        Using New Dialogs()
            ReadSQLLogs()
        End Using
        Assert.Equal(1L, ServerValue("SELECT readed FROM ELogs"))
    End Sub

End Class

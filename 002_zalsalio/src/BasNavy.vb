' Holds the contest logger's shared state and the routines that move contest logs between files,
' the local OleDb database and the SQL Server database. Parameters, loaded from xparameters, and
' the contest settings loaded by SubReadContestParameters feed SendOwnLog and the Cabrillo and
' ADIF writers. SendOwnLog scores the local Qsos table and hands a ClsStation to
' SubSaveLogToServer. Most incoming ADIF and Cabrillo files are taken by name from the
' LogsForReading folder, parsed into the module-level ClsStation and saved with SubSaveLog, or
' moved to strFailedFolder when rejected; the two readers named ToLogger save through
' SubSaveLogtoLogger instead. Exchanges whose first two letters are in a fixed prefix list score
' ten points and others score one, and multipliers count distinct callsigns with ten-point QSOs.
' Parameters, the contest settings and the folder fields have to be set before the routines that
' read them run.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Module BasNavy

    ''' <summary>
    ''' Shared station object that SubReadAdif, SubReadAdif2 and SubReadCabrillo replace with a new
    ''' instance, fill and save. SendOwnLog and SubReadCabrilloToLogger use a local variable or
    ''' parameter of the same name, which shadows this field, so they leave it untouched.
    ''' </summary>
    Public ClsStation As ClsStation
    ''' <summary>
    ''' Filled by ReadStationLog with one station's log header and its QSOs, and read from here by
    ''' the callers of that routine. SubUpdateReferenceINLogs declares a local of the same name and
    ''' does not touch this field.
    ''' </summary>
    Public ClsSationLog As ClsSationLog
    Public ClsLogs As ClsLogs
    Public log As ClsLogs
    ''' <summary>
    ''' The move routines join these folder strings directly to a bare file name, with no separator
    ''' added, so each folder value needs a trailing backslash. The move routines copy from
    ''' strLogsForReadingFolder, while SubReadAdif and SubReadCabrillo open strAppFolder &amp;
    ''' "LogsForReading\". The two have to name the same folder, or a rejected file cannot be found
    ''' when it is moved.
    ''' </summary>
    Public strFailedFolder As String
    Public strReadedFolder As String
    Public strLogsForReadingFolder As String
    Public ClsParameters As ClsParameters
    Public lngTotalPoints As Long
    Public lngTotalQsos As Long
    ''' <summary>
    ''' Holds bare file names with no folder part, rebuilt by SubReadPendingLogs. This is the form
    ''' that SubReadAdif, SubReadCabrillo and the move routines expect as their argument.
    ''' </summary>
    Public ColLokit As Collection
    ''' <summary>
    ''' Scratch collection for the Cabrillo readers. It is rebuilt for each non-empty input line and
    ''' holds the trimmed QSO tokens with 1-based keys, so ColLineData(1) is the band token.
    ''' </summary>
    Public ColLineData As Collection
    ''' <summary>
    ''' Cleared and refilled by the two FcnCountSWLMultiplayers functions, which return its Count.
    ''' HashSet uses the Equals and GetHashCode of clsMultiplayers, so whether two entries with the
    ''' same callsign and id count once depends on that class.
    ''' </summary>
    Public Multiplayers As HashSet(Of clsMultiplayers) = New HashSet(Of clsMultiplayers)
    Public lng1points As Long
    Public lng10points As Long
    Public str1stRef As String
    Public str2stRef As String
    Public lngCorredQso As Long
    Public strMemberName As String
    Public MembersUpdatedOnServer As Date
    Public ColStations As Collection
    ''' <summary>
    ''' Nothing until GetAllClubs has run, and IsClubCall loops over it, so GetAllClubs must run
    ''' first.
    ''' </summary>
    Public ColClubCalls As Collection
    Public ClsQso As New ClsQso
    Public ClsMembers As New ClsMember
    Public colref As New Collection
    Public AllowServer As Boolean = False
    Public ClsNewData As New ClsNewData
    Public ClsAccesMembers As New ClsAccesMembers
    ''' <summary>
    ''' In-memory member list that FcnIsCorrectReferenceAcces and FcnCallFromReferenceAcces search
    ''' by 1-based index from 1 to Count.
    ''' </summary>
    Public Members As New ClsAccesMembers
    Public kerroin As Integer = 1
    Public ClsStyle As New ClsStyle
    Public ClsStationEmail As New ClsStationEMail
    Public ClsStationEmails As New ClsStationEmails

    Public ColHeader As Color = Color.FromArgb(11, 48, 64)
    Public ColHeaderForeColor As Color = Color.FromArgb(11, 48, 64)
    Public ColLabelForeColor As Color = Color.FromArgb(11, 48, 64)
    Public FONTHeaderFont As New Font("Segoe UI Semibold", 9.0F, FontStyle.Regular)
    Public FONTLabelFont As New Font("Segoe UI Semibold", 9.0F, FontStyle.Italic)

    ''' <summary>
    ''' Loaded from the server's ContestParameters table by SubReadContestParameters and written
    ''' back by SaveContestData. Until a load succeeds they hold the Date default, the earliest
    ''' possible date, so FcnContestStarted and FcnDeadlineOver both report True.
    ''' </summary>
    Public ContestStartTime As Date
    Public ContestEndTime As Date
    Public ContestDeadLine As Date
    ''' <summary>
    ''' AllowReply picks the confirmation text in SendOwnLog: 0 leaves out the e-mail sentence.
    ''' FcnCheckAllowTest reads AllowTest from the server again instead of using this field.
    ''' </summary>
    Public AllowELogs As Integer
    Public AllowTest As Integer
    Public AllowReply As Integer
    Public strPwd As String
    Public strPWDEhto As String
    Public strEhtoR As String
    ''' <summary>
    ''' SMTP settings used by SendMailfromELog. FromMail is the login user name there, and SmtpPWD
    ''' is its password.
    ''' </summary>
    Public SmtpServer As String
    Public SmtpPWD As String
    Public SmtpPort As Integer
    ''' <summary>
    ''' The station's own settings. SubReadParametersToLogger or SubReadParametersToDORTELIN fill it
    ''' from xparameters, and SendOwnLog, WriteQSOToTextFile and WriteADIFFile read it, so one of
    ''' the readers has to run before those routines.
    ''' </summary>
    Public Parameters As New ClsParameters
    Public FromMail As String
    Public ContestName As String
    Public ServiceRunning As Integer

    ''' <summary>
    ''' Builds the station's E-Log from Parameters and the whole local Qsos table, then sends it
    ''' with SubSaveLogToServer. The header fields, the class and the score are filled first, each
    ''' table row becomes a QSO entry, and then the save runs. CheckLog is stored unchanged in
    ''' lCheckLog. Any exception ends up in the single catch, which logs it and shows the VB error
    ''' details.
    ''' </summary>
    Public Sub SendOwnLog(Optional ByVal CheckLog As Integer = 0)
        ' The local object shadows the module-level ClsStation, so the E-Log built here does not
        ' disturb a log that the file readers are holding.
        Dim ClsStation As New ClsStation()

        ' The wait cursor is set back to the default in Finally, whether or not the send succeeds.
        Cursor.Current = Cursors.WaitCursor

        Try
            ' Lokin metatiedot
            With ClsStation
                .lCallsign = Parameters.parCallsign
                ' Stored addresses and operator lists put CrLf (LF alone under Mono) between lines. The
                ' E-Log keeps each of them on one line, with commas in place of the line breaks.
                .lAddress = Parameters.parAddress.Replace(vbCrLf, ",").Replace(vbLf, ",")
                .lAssisted = ""
                .lBand = ""
                .lOperator = Parameters.parName
                .lContest = "NAVAL"
                .lName = Parameters.parName
                .lDuplicates = ""
                .lOperators = Parameters.parOperators.Replace(vbCrLf, ",").Replace(vbLf, ",")
                .lPower = ""
                .lMode = ""
                ' FcnTotalQsos counts every row in qsos with no filter, so QSOs marked as dupes
                ' are included in lQSos.
                .lQSos = FcnTotalQsos()
                .lEmail = Parameters.parEmail
                .lFilename = Parameters.parCallsign & " E-Log"
                .lEl = 1

                .lCheckLog = CheckLog
                .lReference = Parameters.parMemberNro
                ' Tarkistetaan onko asema ollut operaattorina
                Dim blnMultiOperator As Boolean = False

                ' Two or more space-separated operator entries (UBound > 0) mark a
                ' multi-operator entry. Example: "A B" gives UBound 1 and counts, while "A" gives
                ' 0 and does not. Operators separated only by the commas that replaced CrLf
                ' count as a single word.
                Dim words As String() = Trim(.lOperators).Split(New Char() {" "c})
                If UBound(words) > 0 Then
                    blnMultiOperator = True
                End If

                ' The text "MULTI-OP" in any letter case also marks a multi-operator entry, even
                ' though it is a single word that the space test above does not catch. Membership
                ' is then decided by FcnIsMember on the own callsign, with any portable part
                ' removed first.
                If UCase(.lOperators) = "MULTI-OP" Then
                    blnMultiOperator = True

                End If

                ' Tarkistetaan onko asema jäsen
                .lMember = If(FcnIsMember(Parameters.parCallsign), "Naval Station", "Non Naval Station")

                ' Lasketaan bandien ja modejen lukumäärät
                Dim lngBandCount As Integer = BasDataTools.GetRowCountOld("Select Count(qBand) from Qsos Group by qBand")
                If lngBandCount = 1 Then
                    .lOpBand = "Single Band"
                Else
                    .lOpBand = "All Band"
                End If

                Dim lngModeCount As Integer = BasDataTools.GetRowCountOld("Select Count(qMode) from Qsos Group by qMode")
                ' More than one mode group gives "Mixed"; otherwise the single stored mode is used
                ' as it stands. The class chain below compares against the exact strings "CW" and
                ' "SSB". A member with one mode stored as anything else, such as "PH", gets none
                ' of A, B or C and keeps whatever lClass already held.
                .lOpMode = If(lngModeCount > 1, "Mixed", GetDataRowWithSQL("Select qMode from Qsos Group by qMode"))

                ' Määritetään luokka
                If .lMember = "Naval Station" And .lOpMode = "Mixed" Then
                    .lClass = "A"
                End If

                If .lMember = "Naval Station" And .lOpMode = "CW" Then
                    .lClass = "B"
                End If

                If .lMember = "Naval Station" And .lOpMode = "SSB" Then
                    .lClass = "C"
                End If

                If .lMember = "Non Naval Station" Then
                    .lClass = "F"
                End If

                ' This test comes last, so a multi-operator entry overrides the member and mode
                ' classes. For example, a member station with mixed modes and operators "A B" is
                ' first given A and then ends as E.
                If blnMultiOperator Then
                    .lClass = "E"
                End If

                ' Lasketaan pisteet ja monikertoimet
                .l1points = CInt(Fcn1pQsos())
                .l10points = Fcn10pQsos()
                ' Score is the count of one-point QSOs plus ten times the count of ten-point QSOs.
                ' For example, 30 one-point and 4 ten-point QSOs give 30 + 40 = 70. Each helper
                ' opens its own connection and counts the whole table, and the two counts are
                ' queried again here rather than reused from the lines above.
                .lPoints = Fcn1pQsos() + (10 * Fcn10pQsos())
                ' FcnMultiPlayers counts distinct worked callsigns among ten-point QSOs, so two
                ' ten-point QSOs with the same station add one multiplier.
                .lMultiplayers = FcnMultiPlayers()
            End With

            ' Luo tietokantayhteys
            Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
            ' This connection is separate from the ones the helper functions above open and close
            ' for their counts.
            conn.Open()


            ' Hae qsot päivämäärän mukaan
            Dim cmdSql As New OleDbCommand("SELECT * FROM Qsos order by qDate", conn)
            ' Rows come in qDate order, so entry 1 of the E-Log is the earliest QSO.
            Dim rs As OleDbDataReader = cmdSql.ExecuteReader()


            ' The counter doubles as the key passed to Add and as the index used to fill the
            ' entry, so keys run 1, 2, 3 in row order.
            Dim i As Integer = 0
            While rs.Read()
                i += 1
                ClsStation.Add(i)
                With ClsStation(i)
                    ' Every QSO read here gets the own callsign from Parameters as both station
                    ' and log key; no station column of the row is read.
                    .qStation = Parameters.parCallsign
                    .qLogKey = Parameters.parCallsign
                    ' qWdate, qDate and qUtc all come from the single stored qDate value. For
                    ' example, a QSO logged at 14:07 gets qUtc "1407".
                    .qWdate = Format(BasDataTools.GetValueOrDefault(Of DateTime)(rs, "qDate"), "yyyy-MM-dd")
                    .qDate = BasDataTools.GetValueOrDefault(Of DateTime)(rs, "qDate")
                    .qUtc = Format(BasDataTools.GetValueOrDefault(Of DateTime)(rs, "qDate"), "HHmm")
                    .qCallsign = BasDataTools.GetValueOrDefault(Of String)(rs, "qCallsign")
                    .qMessageIn = BasDataTools.GetValueOrDefault(Of String)(rs, "qMsgIn")
                    .qMessageOut = BasDataTools.GetValueOrDefault(Of String)(rs, "qMsgOut")
                    .qRvd = BasDataTools.GetValueOrDefault(Of String)(rs, "qReceived")
                    .qSnd = BasDataTools.GetValueOrDefault(Of String)(rs, "qSent")
                    ' The band is read as a Long and narrowed with CInt to fit the Integer qBand
                    ' property.
                    .qBand = CInt(BasDataTools.GetValueOrDefault(Of Long)(rs, "qBand"))
                    .qMode = BasDataTools.GetValueOrDefault(Of String)(rs, "qMode")
                    .qDupe = BasDataTools.GetValueOrDefault(Of Integer)(rs, "qDupe")

                End With
            End While
            ' The reader and connection are closed before the upload, so SubSaveLogToServer works
            ' only with the object built in memory.
            rs.Close()
            conn.Close()

            ' The success message below is shown only when this call returns without throwing. An
            ' exception here goes to the catch, which shows an error instead.
            ClsStation.SubSaveLogToServer()
            Dim strMessage As String
            ' With AllowReply at 0 the user is not promised a confirmation e-mail.
            If AllowReply = 0 Then


                strMessage = "E-Log Updated Successfull!"
            Else
                strMessage = "E-Log Updated Successfull!" & vbNewLine & vbNewLine &
               "You will receive an email confirmation."
            End If
            MsgBox(strMessage & vbLf, vbInformation, "E-log")
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)

            ' The VB Err object is filled from the caught exception, so its number and description
            ' match ex.
            Dim strTxt As String = "Error " & vbLf & CStr(Err.Number) & vbLf & Err.Description & vbLf & Err.HelpFile & vbLf & Err.HelpContext
            MsgBox(strTxt, vbExclamation, "Sending E-Log")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Public Function AddCentury(ByVal strDate As String) As String
        ' Turns six characters in DDMMYY order into "DD.MM.20YY". Mid(strDate, 5) takes the rest
        ' of the string, so any characters past six are carried into the year.
        AddCentury = Left(strDate, 2) & "." & Mid(strDate, 3, 2) & ".20" & Mid(strDate, 5)
    End Function

    Public Function ConvertDate(ByVal strDate As String) As String
        ' Turns YYYYMMDD text into "DD.MM.YYYY". ConDateADIF and the fallback branch of ConDate
        ' rely on this order.
        ConvertDate = Mid(strDate, 7, 2) & "." & Mid(strDate, 5, 2) & "." & Left(strDate, 4)
    End Function

    Public Function FcnMemberMessage(ByVal strMessageIn As String) As Boolean
        ' True when the first two characters, upper-cased, are in the prefix list, so lower-case
        ' exchanges match as well. Text shorter than two characters cannot match. FcnPoints and
        ' FcnPointsSWL repeat the same list, so the three have to be changed together.
        Select Case UCase(Left(strMessageIn, 2))
            Case "MI", "FN", "GR", "IN", "MA", "MF", "CA", "PN", "RN", "YO"
                FcnMemberMessage = True
            Case Else
                FcnMemberMessage = False
        End Select
    End Function

    Public Sub SubMoveFiletoReadedFolder(ByVal strFilename As String)

        Try
            ' File.Copy without the overwrite flag throws when the target exists, so any earlier
            ' copy is deleted first. File.Delete does nothing when the file is missing. The source
            ' is deleted only after the copy succeeds, so a failed copy leaves the file in place,
            ' and the error is logged but not reported to the caller.
            File.Delete(strReadedFolder & strFilename)
            File.Copy(strLogsForReadingFolder & strFilename, strReadedFolder & strFilename)
            File.Delete(strLogsForReadingFolder & strFilename)

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        End Try

    End Sub

    Public Sub SubMoveToFailedFolder(ByVal strFilename As String)

        Try
            ' Same delete, copy, delete sequence as SubMoveFiletoReadedFolder, with
            ' strFailedFolder as the target. A file whose copy fails stays in the reading folder.
            File.Delete(strFailedFolder & strFilename)
            File.Copy(strLogsForReadingFolder & strFilename, strFailedFolder & strFilename)
            File.Delete(strLogsForReadingFolder & strFilename)

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        End Try

    End Sub

    Public Function IsClubCall(ByVal CallSign As String) As Boolean


        ' Loop throug collection objects
        For Each objItem As String In ColClubCalls
            ' Exact, case-sensitive comparison against the trimmed club calls, so the caller has
            ' to pass a trimmed callsign in the same letter case as stored.
            If CallSign = objItem Then Return True
        Next objItem
        Return False
    End Function

    Public Function FcnIsMember(ByVal strCallSign As String) As Boolean
        ' Matches on the base callsign from ExtractCallsign, so "XX1XX/P" is looked up as "XX1XX".
        ' Doubling single quotes keeps a quote inside the callsign within the SQL literal. Any
        ' non-zero count means member.
        Return FcnGetValue(Of Integer)("SELECT Count(Callsign) FROM Members where Callsign='" & Replace(ExtractCallsign(strCallSign), "'", "''") & "'") <> 0
    End Function

    Public Function AddMemberReference(ByVal strCallSign As String, ByVal strReference As String) As Integer

        Dim rowsAffected As Integer = 0

        Try
            ' The reference is split into a two-letter upper-case prefix and a numeric suffix:
            ' "xy12" gives Pref "XY" and Suff 12. A tail that is not a number leaves Suff at 0,
            ' and a reference of two characters or fewer keeps Suff at 0.
            Dim strPref As String = UCase(Left(strReference, 2))
            Dim intSuff As Integer = 0
            If strReference.Length > 2 Then Integer.TryParse(strReference.Substring(2), intSuff)

            Using conn As IDbConnection = CreateConnection(BasDataTools.strConnectCommand)
                conn.Open()

                Dim query As String = "INSERT INTO members (Callsign, Reference, Name, pref, Suff) " &
                                  "VALUES (?, ?, 'Added by N0CLUB', ?, ?)"

                Using cmd As New OleDbCommand(query, DirectCast(conn, OleDbConnection))
                    ' OleDb binds "?" placeholders by position, not by name, so these AddWithValue
                    ' calls have to stay in the same order as the column list in the query.
                    cmd.Parameters.AddWithValue("?", strCallSign)
                    cmd.Parameters.AddWithValue("?", strReference)
                    cmd.Parameters.AddWithValue("?", strPref)
                    cmd.Parameters.AddWithValue("?", intSuff)

                    rowsAffected = cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
            ' The result is -1 on any error, otherwise the row count from ExecuteNonQuery, which
            ' is 1 for a successful insert.
            Return -1
        End Try

        Return rowsAffected
    End Function


    Public Sub GetAllClubs()

        ' The collection is replaced before the query runs, so a failed load leaves an empty list
        ' rather than the previous clubs.
        ColClubCalls = Nothing
        ColClubCalls = New Collection

        Try
            ' Luodaan tietolähde
            Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)

            ' Avataan tietokantayhteys
            conn.Open()

            ' Suoritetaan kysely
            Dim rs As IDataReader = BasDataTools.ExecuteReader("SELECT Callsign FROM Clubs order by Callsign", conn)

            ' Täytetään kokoelma
            While rs.Read
                ' Values are trimmed so that the exact comparison in IsClubCall is not thrown off
                ' by padding that fixed-width columns carry.
                ColClubCalls.Add(Trim(BasDataTools.GetValueOrDefault(Of String)(rs, "Callsign")))

            End While

            ' Suljetaan tietokantayhteys
            rs.Close()
            conn.Close()

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        End Try

    End Sub

    Public Sub GetAllStations()

        ColStations = Nothing
        ColStations = New Collection

        Try
            ' Luodaan tietolähde
            Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)

            ' Avataan tietokantayhteys
            conn.Open()

            ' Suoritetaan kysely
            Dim rs As IDataReader = BasDataTools.ExecuteReader("SELECT lCallsign FROM Logs group by lCallsign order by lCallsign", conn)

            ' Täytetään kokoelma
            While rs.Read
                ' GROUP BY gives one entry per callsign, in alphabetical order, no matter how many
                ' Logs rows share it.
                ColStations.Add(Trim(BasDataTools.GetValueOrDefault(Of String)(rs, "lCallsign")))

            End While

            ' Suljetaan tietokantayhteys
            rs.Close()
            conn.Close()

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' No error handling here, so a failed open or query goes straight to the caller. Each row
    ''' overwrites the previous values, so the last row wins. An empty table leaves Parameters as it
    ''' was.
    ''' </summary>
    Public Sub SubReadParametersToLogger()

        Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        conn.Open()

        Dim cmdSql As New OleDbCommand("SELECT * FROM xparameters", conn)
        Dim rs As OleDbDataReader = cmdSql.ExecuteReader()

        While rs.Read()
            Parameters.parCallsign = BasDataTools.GetValueOrDefault(Of String)(rs, "parCallsign")
            Parameters.parName = BasDataTools.GetValueOrDefault(Of String)(rs, "parName")
            Parameters.parMemberNro = BasDataTools.GetValueOrDefault(Of String)(rs, "parMemberNro")
            Parameters.parClass = BasDataTools.GetValueOrDefault(Of String)(rs, "parClass")
            Parameters.parOperators = BasDataTools.GetValueOrDefault(Of String)(rs, "parOperators")
            Parameters.parAddress = BasDataTools.GetValueOrDefault(Of String)(rs, "parAddress")
            Parameters.parSingleClub = BasDataTools.GetValueOrDefault(Of Integer)(rs, "parSingleClub")
            Parameters.parLatestMsgOut = BasDataTools.GetValueOrDefault(Of Integer)(rs, "parLatestMsgOut")
            Parameters.parEmail = BasDataTools.GetValueOrDefault(Of String)(rs, "parEmail")
            Parameters.parMode = BasDataTools.GetValueOrDefault(Of String)(rs, "parMode")
            Parameters.parBand = BasDataTools.GetValueOrDefault(Of String)(rs, "parBand")

        End While
        rs.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Keeps xparameters to a single row by deleting every row and then inserting the current
    ''' Parameters, in one transaction: when the insert fails, the stored row stays and the user
    ''' is told.
    ''' </summary>
    Public Sub SubSaveParametersFromLogger()

        Dim conn As IDbConnection = Nothing
        Dim transaction As IDbTransaction = Nothing
        Try
            conn = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)

            ' The connection is opened only if CreateConnection handed it back closed.
            If conn.State = ConnectionState.Closed Then
                conn.Open()
            End If
            transaction = conn.BeginTransaction()

            ' Both commands must be given the transaction, because OleDb refuses to run a command
            ' on a connection with a pending transaction unless the command is enlisted in it.
            Using cmdDelete As New OleDbCommand("DELETE FROM xparameters", conn, transaction)
                cmdDelete.ExecuteNonQuery()
            End Using

            ' OleDb ignores the @names and binds by position, so the AddWithValue order must match
            ' the column order in this statement.
            Dim insertQuery As String = "INSERT INTO xparameters (parCallsign, parName, parMemberNro, parClass, parOperators, parAddress, parSingleClub, parLatestMsgOut, parEmail, parMode, parBand) " &
                                    "VALUES (@callsign, @name, @membernro, @class, @operators, @address, @singleclub, @latestmsg, @email, @mode, @band)"

            Using cmdInsert As New OleDbCommand(insertQuery, conn, transaction)
                cmdInsert.Parameters.AddWithValue("@callsign", Parameters.parCallsign)
                cmdInsert.Parameters.AddWithValue("@name", Parameters.parName)
                cmdInsert.Parameters.AddWithValue("@membernro", Parameters.parMemberNro)
                cmdInsert.Parameters.AddWithValue("@class", Parameters.parClass)
                cmdInsert.Parameters.AddWithValue("@operators", Parameters.parOperators)
                cmdInsert.Parameters.AddWithValue("@address", Parameters.parAddress)
                cmdInsert.Parameters.AddWithValue("@singleclub", Parameters.parSingleClub)
                cmdInsert.Parameters.AddWithValue("@latestmsg", Parameters.parLatestMsgOut)
                cmdInsert.Parameters.AddWithValue("@email", Parameters.parEmail)
                cmdInsert.Parameters.AddWithValue("@mode", Parameters.parMode)
                cmdInsert.Parameters.AddWithValue("@band", Parameters.parBand)
                cmdInsert.ExecuteNonQuery()
            End Using
            transaction.Commit()

            MsgBox("Parameters saved successfully.", vbInformation, "Ready")

        Catch ex As Exception
            ' Rolling back restores the rows that the DELETE removed, so a failed insert does not
            ' leave xparameters empty.
            If transaction IsNot Nothing Then transaction.Rollback()
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            MsgBox("Parameters not saved: " & ex.Message, vbExclamation, "Failed")
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

    End Sub
    Public Sub SubReadParametersToDORTELIN()

        Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        conn.Open()

        Dim cmdSql As New OleDbCommand("SELECT * FROM xparameters", conn)
        Dim rs As OleDbDataReader = cmdSql.ExecuteReader()

        While rs.Read()
            Parameters.parCallsign = BasDataTools.GetValueOrDefault(Of String)(rs, "parCallsign")
            Parameters.parName = BasDataTools.GetValueOrDefault(Of String)(rs, "parName")
            ' The parReference column feeds parMemberNro here, and SubSaveParametersFromDORTELIN
            ' writes parMemberNro back to parReference, so the two stay paired.
            Parameters.parMemberNro = BasDataTools.GetValueOrDefault(Of String)(rs, "parReference")
            Parameters.parAddress = BasDataTools.GetValueOrDefault(Of String)(rs, "parAddress")
            Parameters.parEmail = BasDataTools.GetValueOrDefault(Of String)(rs, "parEmail")
            Parameters.parMode = BasDataTools.GetValueOrDefault(Of String)(rs, "parMode")
            Parameters.parBand = BasDataTools.GetValueOrDefault(Of String)(rs, "parBand")

        End While
        rs.Close()
        conn.Close()

        ' VB string comparison treats Nothing as equal to "", so a NULL column also gets the
        ' default "CW", and the band below gets "80m".
        If Parameters.parMode = "" Then
            Parameters.parMode = "CW"
        End If

        If Parameters.parBand = "" Then
            Parameters.parBand = "80m"
        End If

    End Sub
    Public Sub SubSaveParametersFromDORTELIN()

        Dim conn As IDbConnection = Nothing
        Dim transaction As IDbTransaction = Nothing
        Try
            conn = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)

            If conn.State = ConnectionState.Closed Then
                conn.Open()
            End If
            transaction = conn.BeginTransaction()

            ' The new row is inserted with only these seven columns, so any other columns of
            ' xparameters get their database defaults after the delete.
            Using cmdDelete As New OleDbCommand("DELETE FROM xparameters", conn, transaction)
                cmdDelete.ExecuteNonQuery()
            End Using

            Dim insertQuery As String = "INSERT INTO xparameters (parCallsign, parName, parReference,parAddress, parEmail, parMode, parBand) " &
                                    "VALUES (@callsign, @name, @reference, @address,  @email, @mode, @band)"

            Using cmdInsert As New OleDbCommand(insertQuery, conn, transaction)
                cmdInsert.Parameters.AddWithValue("@callsign", Parameters.parCallsign)
                cmdInsert.Parameters.AddWithValue("@name", Parameters.parName)
                cmdInsert.Parameters.AddWithValue("@reference", Parameters.parMemberNro)
                cmdInsert.Parameters.AddWithValue("@address", Parameters.parAddress)
                cmdInsert.Parameters.AddWithValue("@email", Parameters.parEmail)
                cmdInsert.Parameters.AddWithValue("@mode", Parameters.parMode)
                cmdInsert.Parameters.AddWithValue("@band", Parameters.parBand)
                cmdInsert.ExecuteNonQuery()
            End Using
            transaction.Commit()

            MsgBox("Parameters saved successfully.", vbInformation, "Saved")

        Catch ex As Exception
            If transaction IsNot Nothing Then transaction.Rollback()
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            MsgBox("Parameters not saved: " & ex.Message, vbExclamation, "Failed")
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

    End Sub

    Public Function FcnQsoTime(ByVal Id As Long) As Date
        ' Without a valid Id the current time is returned, and the same happens when no row is
        ' found or the query fails.
        If Id <= 0 Then
            Return Now
        End If

        Try
            Dim qTime As Date = FcnGetValue(Of Date)("SELECT qDate FROM Qsos WHERE Id=" & CStr(Id))
            ' Comparing a Date with Nothing compares it with the Date default, which is what
            ' FcnGetValue returns when no row matched, so a missing QSO gives Now. A Long argument
            ' selects this overload, while a DateTime argument selects the Boolean one further
            ' down.
            Return If(qTime = Nothing, Now, qTime)

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
            Return Now
        End Try
    End Function


    Public Sub SubReadPendingLogs()

        ColLokit = Nothing

        ' A new collection is created on each call, so repeated scans do not add the same file
        ' twice.
        ColLokit = New Collection

        Dim Folder As String = strAppFolder & "LogsForReading\"

        Dim files As String() = Directory.GetFiles(Folder)

        For Each strFile As String In files
            ' Only the file name is kept, without the folder. The order is whatever
            ' Directory.GetFiles returns, which is not guaranteed to be sorted.
            ColLokit.Add(Path.GetFileName(strFile))
        Next strFile

    End Sub

    Public Function FcnIsCorrectReference(ByVal strCallSign As String, ByVal strReference As String) As Integer
        If strReference Is Nothing OrElse Trim(strReference) = "" Then Return 0
        ' A valid reference has two letters followed by a number, so anything shorter than three
        ' characters fails. "XY12" passes, and "XY1A" fails the TryParse below.
        If strReference.Length < 3 Then Return 0
        Try
            Dim strPref As String = strReference.Substring(0, 2).ToUpper()
            Dim intSuff As Integer
            If Not Integer.TryParse(strReference.Substring(2), intSuff) Then Return 0

            Dim strCallOnly As String = ExtractCallsign(strCallSign)
            Dim strSQL As String =
            "SELECT Count(Callsign) FROM Members WHERE Callsign='" & Replace(strCallOnly, "'", "''") & "' AND Pref='" & Replace(strPref, "'", "''") & "' AND Suff=" & CStr(intSuff)

            ' Returns the raw count, which can be more than 1 if the member table holds duplicate
            ' rows, so callers should test for non-zero. Errors in the catch below return 0
            ' without being logged.
            Return FcnGetValue(Of Integer)(strSQL)
        Catch
            Return 0
        End Try
    End Function
    Public Function FcnIsCorrectReferenceOld(ByVal strCallSign As String, ByVal strReference As String) As Integer

        If Trim(strReference) = "" Then
            Exit Function
        Else
            ' With Resume Next, a tail that CInt cannot convert leaves intSuff at 0 and the query
            ' still runs. An empty reference exits early with the Integer default of 0.
            On Error Resume Next
            Dim strPref As String = UCase(Left(strReference, 2))
            Dim intSuff As Integer = CInt(Right(strReference, Len(strReference) - 2))

            Dim strSQL As String = "SELECT Count(Callsign) FROM Members where Callsign='" & Replace(ExtractCallsign(strCallSign), "'", "''") & "' and Pref='" & Replace(strPref, "'", "''") & "' and Suff=" & CStr(intSuff)

            Return FcnGetValue(Of Integer)(strSQL)
        End If
    End Function

    Public Function FcnIsCorrectReferenceAcces(ByVal strCallSign As String, ByVal strReference As String) As Integer
        If strReference Is Nothing OrElse Trim(strReference).Length < 3 Then Return 0

        Try

            Dim strPref As String = strReference.Substring(0, 2).ToUpper()
            Dim intSuff As Integer
            If Not Integer.TryParse(strReference.Substring(2), intSuff) Then Return 0

            ' Unlike FcnIsCorrectReference, the callsign is compared as given, with no
            ' ExtractCallsign and case-sensitive, so "XX1XX/P" does not match a member stored as
            ' "XX1XX". The first match returns 1.
            For i As Integer = 1 To Members.Count
                If Members(i).Callsign = strCallSign AndAlso
                   Members(i).Pref = strPref AndAlso
                   Members(i).Suff = intSuff Then
                    Return 1
                End If
            Next i
        Catch
            Return 0
        End Try

        Return 0
    End Function


    Public Function FcnIsCorrectReferenceAccesOld(ByVal strCallSign As String, ByVal strReference As String) As Integer

        Dim i As Integer

        If Trim(strReference) = "" Then
            Exit Function
        Else
            ' With Resume Next, a reference CInt cannot convert leaves intSuff at 0. When nothing
            ' matches, the function falls off the end and returns 0.
            On Error Resume Next

            Dim strPref As String = UCase(Left(strReference, 2))
            Dim intSuff As Integer = CInt(Right(strReference, Len(strReference) - 2))

            For i = 1 To Members.Count
                If Members(i).Callsign = strCallSign And Members(i).Pref = strPref And Members(i).Suff = intSuff Then
                    Return 1
                End If
            Next i
        End If
    End Function

    Public Function FcnCallListReference(ByVal strReference As String) As String
        ' Needs at least three characters and a numeric tail, otherwise the result is "". No
        ' members, an invalid tail or a database error all return "" as well.
        If String.IsNullOrEmpty(strReference) OrElse strReference.Length < 3 Then Return ""

        Dim sb As New Text.StringBuilder()
        Try
            Dim refPref As String = UCase(Left(strReference, 2))
            Dim refSuff As Integer

            If Not Integer.TryParse(strReference.Substring(2), refSuff) Then Return ""

            Using conn As IDbConnection = CreateConnection(BasDataTools.strConnectCommand)
                conn.Open()
                Dim sql As String = "SELECT Callsign FROM Members WHERE Pref='" & Replace(refPref, "'", "''") & "' AND Suff=" & CStr(refSuff) & " ORDER BY Callsign"

                Using cmd As IDbCommand = conn.CreateCommand()
                    cmd.CommandText = sql
                    Using rs As IDataReader = cmd.ExecuteReader()
                        While rs.Read()
                            Dim call1 As String = GetValueOrDefault(Of String)(rs, "Callsign").Trim()
                            ' The separator goes in before every name except the first, so two
                            ' members give "AA1A, BB2B", sorted by callsign.
                            If sb.Length > 0 Then sb.Append(", ")
                            sb.Append(call1)
                        End While
                    End Using
                End Using
            End Using

            Return sb.ToString()

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
            Return ""
        End Try
    End Function

    Public Function FcnCallListReferenceOld(ByVal strReference As String) As String

        Try
            Dim strCall1 As String
            Dim strCallList As String = ""

            '  Luodaan tietolähde
            Dim rs As IDataReader
            Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)

            '  Avataan tietokantayhteys
            conn.Open()

            Dim intSuff As Integer
            Dim strPref As String = UCase(Left(strReference, 2))
            intSuff = CInt(Right(strReference, Len(strReference) - 2))
            Dim strSQL As String = "SELECT Callsign FROM Members where Pref='" & Replace(strPref, "'", "''") & "' and Suff=" & CStr(intSuff) & " order by Callsign"
            rs = BasDataTools.ExecuteReader(strSQL, conn)

            While rs.Read
                strCall1 = GetValueOrDefault(Of String)(rs, "Callsign")
                ' Each name is added as " NAME,". Dropping the last comma and trimming the leading
                ' space turns " AA1A, BB2B," into "AA1A, BB2B".
                strCallList = strCallList & " " & strCall1 & ","
            End While
            ' Suljetaan tietokantayhteys
            rs.Close()
            conn.Close()
            If strCallList <> "" Then
                If strCallList.EndsWith(",") Then
                    strCallList = strCallList.Substring(0, strCallList.Length - 1)
                End If
            End If

            FcnCallListReferenceOld = Trim(strCallList)
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return ""
        End Try
    End Function

    Public Function FcnCallFromReference(ByVal strReference As String) As String

        If String.IsNullOrEmpty(strReference) OrElse strReference.Trim().Length < 3 Then
            Return ""
        End If

        Try
            Dim prefix As String = strReference.Substring(0, 2).ToUpper()
            Dim number As Integer
            If Not Integer.TryParse(strReference.Substring(2), number) Then
                Return ""
            End If

            ' The query has no ORDER BY, so when several members share a reference, the database
            ' decides which callsign FcnGetValue returns.
            Dim sql As String = "SELECT Callsign FROM Members WHERE Pref='" & Replace(prefix, "'", "''") & "' AND Suff=" & CStr(number)
            Return FcnGetValue(Of String)(sql)

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
            Return ""
        End Try
    End Function


    Public Function FcnCallFromReferenceold(ByVal strReference As String) As String

        If Trim(strReference) = "" Then
            Return ""
        Else
            Try
                Dim intSuff As Integer
                Dim strPref As String
                strPref = UCase(Left(strReference, 2))
                ' Right with a negative length throws for references shorter than two characters,
                ' and CInt throws on a tail that is not a number. Both go to the catch and return
                ' "".
                intSuff = CInt(Right(strReference, Len(strReference) - 2))
                Return FcnGetValue(Of String)("SELECT Callsign FROM Members where Pref='" & Replace(strPref, "'", "''") & "' and Suff=" & CStr(intSuff))
            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
                Return ""
            End Try
        End If
    End Function

    Public Function FcnReferenceFromCall(ByVal strCallsign As String, ByVal strMemberNro As String) As String


        Dim strReference As String
        Dim blnSame As Boolean
        Dim strNote As String

        If Trim(strCallsign) = "" Then
            Return ""
        Else
            Try
                strReference = ""
                '  Luodaan tietolähde
                Dim rs As IDataReader
                Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)

                '  Avataan tietokantayhteys
                conn.Open()

                ' One row per member entry of the base callsign, so a station listed under several
                ' references yields all of them.
                rs = BasDataTools.ExecuteReader("SELECT Reference FROM Members where Callsign='" & Replace(ExtractCallsign(strCallsign), "'", "''") & "'", conn)

                While rs.Read
                    strReference = strReference & BasDataTools.GetValueOrDefault(Of String)(rs, "Reference") & " "
                    ' If any listed reference equals strMemberNro exactly, no note is produced.
                    ' blnSame starts as False by default.
                    If BasDataTools.GetValueOrDefault(Of String)(rs, "Reference") = strMemberNro Then blnSame = True

                End While
                ' Suljetaan tietokantayhteys
                rs.Close()
                conn.Close()
                If Trim(strReference) <> "" And blnSame = False Then
                    ' For example, a call listed as XY1 and XY2 and checked against XY3 gives
                    ' "(CALL=XY1 XY2 in Memberlist )", with the spaces between references kept as
                    ' built.
                    strNote = "(" & strCallsign & "=" & Trim(strReference) & " in Memberlist )"
                Else
                    strNote = ""
                End If
                FcnReferenceFromCall = strNote
            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
                Return ""
            End Try
        End If

    End Function

    Public Function FcnReferenceFromCall2(ByVal strCallsign As String) As String


        Dim strReference As String
        Dim strNote As String

        If Trim(strCallsign) = "" Then
            Return ""
        Else
            Try
                strReference = ""
                '  Luodaan tietolähde
                Dim rs As IDataReader
                Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)

                '  Avataan tietokantayhteys
                conn.Open()

                rs = BasDataTools.ExecuteReader("SELECT Reference FROM Members where Callsign='" & Replace(ExtractCallsign(strCallsign), "'", "''") & "'", conn)

                While rs.Read
                    strReference = strReference & BasDataTools.GetValueOrDefault(Of String)(rs, "Reference") & " "

                End While
                ' Suljetaan tietokantayhteys
                rs.Close()
                conn.Close()
                ' Unlike FcnReferenceFromCall, there is no reference to compare against, so the
                ' note appears whenever the call has any member entry.
                If Trim(strReference) <> "" Then
                    strNote = "(" & strCallsign & "=" & Trim(strReference) & " in Memberlist )"
                Else
                    strNote = ""
                End If
                FcnReferenceFromCall2 = strNote
            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
                Return ""
            End Try
        End If

    End Function


    Public Function AddMemberReferenceWithName(ByVal strCallSign As String, ByVal strReference As String, ByVal strName As String) As Integer

        Dim rowsAffected As Integer = 0

        Try
            Dim strPref As String = UCase(Left(strReference, 2))
            Dim intSuff As Integer = 0
            ' When strReference is Nothing, Left gives "" but .Length throws, and the catch
            ' returns -1.
            If strReference.Length > 2 Then Integer.TryParse(strReference.Substring(2), intSuff)

            Using conn As IDbConnection = CreateConnection(BasDataTools.strConnectCommand)
                conn.Open()

                Dim query As String = "INSERT INTO members (Callsign, Reference, Name, pref, Suff) " &
                                  "VALUES (?, ?, ?, ?, ?)"

                ' Five positional "?" parameters, bound in the order they are added, including the
                ' caller's name in place of a fixed text.
                Using cmd As New OleDbCommand(query, DirectCast(conn, OleDbConnection))
                    cmd.Parameters.AddWithValue("?", strCallSign)
                    cmd.Parameters.AddWithValue("?", strReference)
                    cmd.Parameters.AddWithValue("?", strName)
                    cmd.Parameters.AddWithValue("?", strPref)
                    cmd.Parameters.AddWithValue("?", intSuff)

                    rowsAffected = cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
            Return -1
        End Try

        Return rowsAffected
    End Function


    Public Sub ReCalculatePoints(ByVal strStation As String)
        Dim lngPoints As Long
        Dim lngMultis As Long
        Dim lngQsosPointsMultiplied As Long


        ' Total points stored for this log's QSOs, keyed by qLogKey.
        lngPoints = FcnGetValue(Of Long)("Select Sum(qpoint) from qsos where qLogKey='" & Replace(strStation, "'", "''") & "'")

        ' The inner DISTINCT yields one row per callsign with a ten-point QSO in this log, so the
        ' outer count is the number of multipliers.
        lngMultis = GetRowCount("Select Count(*) FROM (Select DISTINCT qCallsign FROM Qsos WHERE qPoint = 10 And qLogkey = '" & Replace(strStation, "'", "''") & "')")

        ' Math.Max keeps a log without multipliers at its raw points instead of zero. For example,
        ' 70 points with 4 multipliers gives 280, and 70 points with 0 multipliers gives 70.
        lngQsosPointsMultiplied = Math.Max(lngMultis, 1) * lngPoints

        ' Writes multipliers, points and total score to every Logs row with this callsign.
        Dim strSql As String = "Update logs set lMultiplayers=" & CStr(lngMultis) & ",lPoints=" & CStr(lngPoints) & ",lScoretotal=" & CStr(lngQsosPointsMultiplied) & " where lCallsign='" & Replace(strStation, "'", "''") & "'"

        BasDataTools.UpdateWithSQL(strSql, False)


    End Sub

    Public Function FcnMultiPlayersSWL(ByVal strCallsign As String) As Long
        Dim rs As IDataReader
        Dim i As Integer = 0
        Dim conn As IDbConnection = CreateConnection(BasDataTools.strConnectCommand)

        conn.Open()

        ' UNION ALL stacks both callsign columns of this log's ten-point rows, and GROUP BY folds
        ' repeats, giving one row per distinct callsign. For example, QSOs A–B and A–C give A, B
        ' and C, which is 3.
        Dim query As String = "SELECT CombinedCallsigns, COUNT(*) AS TotalCount " &
                          "FROM (" &
                          "SELECT qCallsign1 AS CombinedCallsigns FROM Qsos WHERE qLogKey='" & Replace(strCallsign, "'", "''") & "' and qPoints = 10 " &
                          "UNION ALL " &
                          "SELECT qCallsign2 AS CombinedCallsigns FROM Qsos WHERE qLogKey='" & Replace(strCallsign, "'", "''") & "' and qPoints = 10" &
                          ") AS SubQuery " &
                          "GROUP BY CombinedCallsigns"

        Try
            rs = ExecuteReader(query, conn)
            ' Rows are counted by reading through them, since the grouped query returns the
            ' callsigns, not a count. Errors return 0.
            While rs.Read
                i += 1

            End While
            Return i

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return 0
        Finally

            conn.Close()

        End Try

    End Function
    Public Sub ReCalculatePointsSWL(ByVal strStation As String)
        Dim lngPoints As Long
        Dim lngMultis As Long
        Dim lngQsosPointsMultiplied As Long

        lngPoints = FcnGetValue(Of Long)("Select Sum(qpoint) from qsos where qLogKey='" & Replace(strStation, "'", "''") & "'")

        ' Counts multipliers by the number of rows the GROUP BY returns, one per distinct
        ' callsign. The score then uses the same formula as ReCalculatePoints.
        lngMultis = GetRowCountOld("Select qCallsign from Qsos Where qPoint=10 and qlogkey='" & Replace(strStation, "'", "''") & "' group by qCallsign")

        lngQsosPointsMultiplied = Math.Max(lngMultis, 1) * lngPoints

        Dim strSql As String = "Update logs set lMultiplayers=" & CStr(lngMultis) & ",lPoints=" & CStr(lngPoints) & ",lScoretotal=" & CStr(lngQsosPointsMultiplied) & " where lCallsign='" & Replace(strStation, "'", "''") & "'"

        UpdateWithSQL(strSql, False)

    End Sub

    Public Function FcnRecordsCount(ByVal strSQL As String) As Long
        Try
            ' The caller supplies the whole count query. Errors are logged and give 0.
            Return FcnGetValue(Of Long)(strSQL)

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return 0
        End Try
    End Function

    Public Function FcnFindBiggerstMsgOut() As Long
        Try

            ' Val takes the leading number of each exchange, so "012" counts as 12. Text that
            ' begins with letters counts as 0, which leaves the highest purely numeric serial as
            ' the result.
            Return FcnGetValue(Of Long)("Select MAX(Val(qMsgOut)) As SuurinLuku From qsos")

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Reads an ADIF file from the reading folder into the module-level ClsStation. It handles both
    ''' whole records on one line ending in &lt;EOR&gt; and one field per line. The log is saved
    ''' with SubSaveLog, or moved to the failed folder when no station callsign or no sent exchange
    ''' was found or when parsing throws.
    ''' </summary>
    Public Sub SubReadAdif(ByVal strFilename As String)
        Dim fn = strAppFolder & "LogsForReading\" & strFilename

        ' Group 1 is the field name, group 2 the declared length, and group 3 the text up to the
        ' next "<". The declared length then cuts the value, so "<CALL:5>XX1XX " gives "XX1XX".
        ' Tags are expected in NAME:LENGTH form.
        Dim myRegEx As New Regex("<(.+?):(\d+)>([^<]+)")
        Dim QsoActive As Boolean = False

        Dim strStationCall As String = ""
        Dim strLogReference As String = ""
        Dim blnNoSentExchange As Boolean = True

        Try
            ClsStation = Nothing
            ' A new instance, so QSOs from an earlier file are not carried into this one.
            ClsStation = New ClsStation
            Using tr As New StreamReader(fn)
                Dim strLine As String
                Dim x As ClsStation = ClsStation
                While Not tr.EndOfStream
                    ' The whole line is upper-cased, so tag names, the <EOR> test and the stored
                    ' values are all upper-case.
                    strLine = UCase(tr.ReadLine())
                    Dim line As String = strLine
                    If strLine.EndsWith("<EOR>") Then
                        Dim fieldMatch = myRegEx.Match(line)

                        ' QsoActive ties field-per-line records together. The first field line
                        ' opens a row, and the flag stays set until a line ending in <EOR> clears
                        ' it. Header lines that match the pattern also open a row, and the first
                        ' QSO's fields then land in that same row.
                        If Not QsoActive Then
                            ' Qso found, add new row!
                            x.Add(x.Count + 1)
                            QsoActive = True
                        End If

                        While (fieldMatch.Success)
                            Dim fieldName As String = fieldMatch.Groups(1).Value
                            Dim length As Integer = Integer.Parse(fieldMatch.Groups(2).Value)

                            ' Substring throws if the declared length is longer than the captured
                            ' text. The catch then moves the file to the failed folder.
                            Dim dataFromLine As String = fieldMatch.Groups(3).Value.Substring(0, length)

                            Select Case UCase(fieldName)
                                Case "STATION_CALLSIGN"
                                    strStationCall = dataFromLine
                                    x(x.Count).qStation = dataFromLine
                                Case "CALL"
                                    x(x.Count).qCallsign = dataFromLine
                                Case "QSO_DATE"
                                    x(x.Count).qWdate = dataFromLine
                                Case "TIME_ON"
                                    ' qDate is built when TIME_ON arrives, from the qWdate read so
                                    ' far. QSO_DATE has to come before TIME_ON in the record, or
                                    ' the date is parsed from an empty or stale value.
                                    x(x.Count).qUtc = dataFromLine

                                    ' Parse date and time
                                    x(x.Count).qDate = ConDateADIF(x(x.Count).qWdate, x(x.Count).qUtc)
                                Case "RST_SENT"
                                    x(x.Count).qSnd = dataFromLine
                                Case "RST_RCVD"
                                    x(x.Count).qRvd = dataFromLine
                                Case "BAND"
                                    ' The last character of the band is dropped before BandX, so
                                    ' "80M" is passed as "80" and "160M" as "160".
                                    x(x.Count).BandX(dataFromLine.Substring(0, dataFromLine.Length - 1))
                                Case "MODE"
                                    x(x.Count).ModeX(dataFromLine)

                                Case "STX_STRING", "STX"
                                    If dataFromLine.StartsWith("NN") Then
                                        ' A leading "NN" is cut off before the spaces are removed,
                                        ' so "NN XY 12" is stored as "XY12".
                                        dataFromLine = dataFromLine.Substring(2)
                                    End If

                                    x(x.Count).qMessageOut = dataFromLine.Replace(" ", "").ToUpper()
                                    ' strLogReference keeps the first member-style sent exchange as it was
                                    ' before spaces were removed, so the log reference can differ
                                    ' in spacing from qMessageOut. blnNoSentExchange turns False on any sent
                                    ' exchange, whether member-style or not.
                                    If FcnMemberMessage(dataFromLine) And strLogReference = "" Then strLogReference = dataFromLine
                                    blnNoSentExchange = False

                                Case "SRX_STRING", "SRX"
                                    ' The received exchange is stored as read, upper-cased but
                                    ' with its spaces and any "NN" kept, unlike the sent exchange
                                    ' above.
                                    x(x.Count).qMessageIn = dataFromLine


                            End Select

                            ' Get next match
                            line = line.Substring(fieldMatch.Index + fieldMatch.Length)
                            ' Matching continues on the rest of the line after the current match,
                            ' so each field is read once. Match.Index is relative to the shortened
                            ' line.
                            fieldMatch = myRegEx.Match(line)
                        End While

                        ' New line -> RESET
                        QsoActive = False

                    ElseIf myRegEx.IsMatch(strLine) Then

                        If Not QsoActive Then
                            ' Qso found, add new row!
                            x.Add(x.Count + 1)
                            QsoActive = True
                        End If

                        ' In the field-per-line layout only the first field on a line is read.
                        Dim fieldMatch = myRegEx.Match(strLine)

                        Dim fieldName As String = fieldMatch.Groups(1).Value

                        Dim length As Integer = Integer.Parse(fieldMatch.Groups(2).Value)
                        Dim dataFromLine As String = fieldMatch.Groups(3).Value.Substring(0, length)

                        Select Case UCase(fieldName)
                            Case "STATION_CALLSIGN"
                                strStationCall = dataFromLine
                                x(x.Count).qStation = dataFromLine

                            Case "CALL"
                                x(x.Count).qCallsign = dataFromLine

                            Case "QSO_DATE"
                                x(x.Count).qWdate = dataFromLine

                            Case "TIME_ON"
                                x(x.Count).qUtc = dataFromLine

                                ' Parse date and time
                                x(x.Count).qDate = ConDateADIF(x(x.Count).qWdate, x(x.Count).qUtc)

                            Case "RST_SENT"
                                x(x.Count).qSnd = dataFromLine

                            Case "RST_RCVD"
                                x(x.Count).qRvd = dataFromLine

                            Case "BAND"
                                x(x.Count).BandX(dataFromLine.Substring(0, dataFromLine.Length - 1))

                            Case "MODE"
                                x(x.Count).ModeX(dataFromLine)

                            Case "STX_STRING", "STX"
                                If dataFromLine.StartsWith("NN") Then
                                    dataFromLine = dataFromLine.Substring(2)
                                End If

                                x(x.Count).qMessageOut = dataFromLine.Replace(" ", "").ToUpper()
                                If FcnMemberMessage(dataFromLine) And strLogReference = "" Then strLogReference = dataFromLine
                                blnNoSentExchange = False

                            Case "SRX_STRING", "SRX"
                                x(x.Count).qMessageIn = dataFromLine

                        End Select
                    End If
                End While


                x = Nothing

            End Using
            ' blnNoSentExchange is still True only when no sent-exchange field was read at all.
            If strStationCall = "" Or blnNoSentExchange Then
                ' Nothing is saved. The file goes to strFailedFolder and the routine returns.
                SubMoveToFailedFolder(strFilename)
                Exit Sub
            End If

            ' strStationCall holds the last STATION_CALLSIGN seen, because each one overwrites the
            ' previous value. lReference holds the first member-style sent exchange.
            ClsStation.lCallsign = strStationCall
            ClsStation.lFilename = strFilename
            ClsStation.lReference = strLogReference
            ClsStation.SubSaveLog()


        Catch ex As Exception
            ' The message box appears before the error is logged and the file is moved, so the
            ' move waits until the user closes it.
            MsgBox(ex.Message)
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            SubMoveToFailedFolder(strFilename)
        End Try

    End Sub

    ''' <summary>
    ''' Expects a full path. It reads only lines ending in "&lt;EOR&gt;" with that exact case, since
    ''' lines are not upper-cased here, and adds one row for each such line. Values keep their case,
    ''' only STX_STRING and SRX_STRING are read for the exchanges, and the log is saved without the
    ''' station or exchange checks of SubReadAdif.
    ''' </summary>
    Public Sub SubReadAdif2(ByVal strFilename As String)
        Dim myRegEx As New Regex("<(.+?):(\d+)>([^<]+)")
        Dim QsoActive As Boolean = False
        Dim strStationCall As String = ""
        Dim strLogReference As String = ""
        Try
            ClsStation = Nothing
            ClsStation = New ClsStation
            Using tr As New StreamReader(strFilename)
                Dim strLine As String
                Dim x As ClsStation = ClsStation
                While Not tr.EndOfStream
                    strLine = tr.ReadLine()
                    Dim line As String = strLine

                    If strLine.EndsWith("<EOR>") Then
                        Dim fieldMatch = myRegEx.Match(line)

                        x.Add(x.Count + 1)

                        While (fieldMatch.Success)
                            Dim fieldName As String = fieldMatch.Groups(1).Value
                            Dim length As Integer = Integer.Parse(fieldMatch.Groups(2).Value)

                            Dim dataFromLine As String = fieldMatch.Groups(3).Value.Substring(0, length)

                            Select Case UCase(fieldName)
                                Case "STATION_CALLSIGN"
                                    strStationCall = dataFromLine
                                    x(x.Count).qStation = dataFromLine
                                Case "CALL"
                                    x(x.Count).qCallsign = dataFromLine
                                Case "QSO_DATE"
                                    x(x.Count).qWdate = dataFromLine
                                Case "TIME_ON"
                                    x(x.Count).qUtc = dataFromLine

                                    ' Parse date and time
                                    x(x.Count).qDate = ConDateADIF(x(x.Count).qWdate, x(x.Count).qUtc)
                                Case "RST_SENT"
                                    x(x.Count).qSnd = dataFromLine
                                Case "RST_RCVD"
                                    x(x.Count).qRvd = dataFromLine
                                Case "BAND"
                                    x(x.Count).BandX(dataFromLine.Substring(0, dataFromLine.Length - 1))
                                Case "MODE"
                                    x(x.Count).ModeX(dataFromLine)

                                Case "STX_STRING"
                                    x(x.Count).qMessageOut = dataFromLine
                                    If FcnMemberMessage(dataFromLine) And strLogReference = "" Then strLogReference = dataFromLine
                                Case "SRX_STRING"
                                    x(x.Count).qMessageIn = dataFromLine


                            End Select

                            ' Get next match
                            line = line.Substring(fieldMatch.Index + fieldMatch.Length)
                            fieldMatch = myRegEx.Match(line)
                        End While

                        ' New line -> RESET
                        QsoActive = False


                    End If
                End While


                x = Nothing

            End Using
            ClsStation.lCallsign = strStationCall
            ClsStation.lFilename = strFilename
            ClsStation.lReference = strLogReference
            ClsStation.SubSaveLog()

        Catch ex As Exception
            MsgBox(ex.Message)
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            ' Path.GetFileName is needed because the move routine takes a bare name and looks for
            ' it in strLogsForReadingFolder.
            SubMoveToFailedFolder(Path.GetFileName(strFilename))
        End Try

    End Sub


    ''' <summary>
    ''' Reads a Cabrillo file from the reading folder into the module-level ClsStation. Header keys
    ''' are normalised, and QSO lines are split into ten positional fields. The log is saved with
    ''' SubSaveLog, while short or badly formatted QSO lines, or any exception, send the file to the
    ''' failed folder.
    ''' </summary>
    Public Sub SubReadCabrillo(Optional ByVal strFilename As String = " ")

        Dim i As Integer
        Dim strInputLine As String

        ClsStation = Nothing
        ClsStation = New ClsStation

        Try
            Dim strFile As String = strAppFolder & "LogsForReading\" & strFilename

            Using sr As StreamReader = New StreamReader(strFile)
                Dim x As ClsStation = ClsStation

                While sr.EndOfStream <> True
                    strInputLine = sr.ReadLine()
                    If Len(Trim(strInputLine)) > 0 Then
                        ' Removing "SOAPBOX:" turns a soapbox line into its bare text, which the
                        ' Select below ignores unless that text itself starts with a known key and
                        ' a colon.
                        strInputLine = strInputLine.Replace("SOAPBOX:", "")
                        ' Splitting on ":" keeps only the text up to a second colon in words(1). A
                        ' key line with no colon at all throws on words(1), and the catch moves
                        ' the file to the failed folder.
                        Dim words As String() = strInputLine.Split(New Char() {":"c})

                        ColLineData = Nothing
                        ColLineData = New Collection

                        Dim key As String = Trim(UCase(words(0)))

                        ' Normalisaatio: Kategoriat ja osoitteet
                        If key = "CATEGORY" Then key = "CLASS"
                        ' Normalisation in order: "CATEGORY" and anything containing CLASS map to
                        ' CLASS, so "CLASS-INFO" becomes CLASS. Other examples are
                        ' "CATEGORY-POWER" to POWER, "MEMBER-NRO" to MEMBER and "ADDRESS-CITY" to
                        ' ADDRESS. "CATEGORY-OPERATOR" and "CATEGORY-ASSISTED" stay unchanged.
                        If key.Contains("ADDRESS") Then key = "ADDRESS"
                        If key.Contains("CLASS") Then key = "CLASS"
                        If key.Contains("POWER") Then key = "POWER"
                        If key.Contains("MEMBER") Then key = "MEMBER"


                        Select Case key
                            Case "CONTEST"
                                ' The contest name is fixed to "NAVAL" whatever the file states.
                                x.lContest = "NAVAL"

                            Case "CALLSIGN"
                                x.lCallsign = Trim(words(1))

                            Case "CATEGORY-OPERATOR", "OPERATOR"
                                x.lOperator = Trim(words(1))

                            Case "MEMBER"
                                x.lReference = Trim(words(1))

                            Case "CATEGORY-BAND"
                                x.lBand = Trim(words(1))

                            Case "CATEGORY-MODE"
                                x.lMode = Trim(words(1))

                            Case "POWER"
                                x.lPower = If(Trim(words(1)), "")

                            Case "CLASS"
                                ' Any class text containing "SWL" becomes "D", and only the first
                                ' class header is kept. For example, "CATEGORY: SWL" followed by
                                ' "CLASS-INFO: A" leaves "D".
                                If words(1).Contains("SWL") Then
                                    words(1) = "D"   'Uusi kategoria luettelomerkinnöille
                                End If
                                If x.lClass = "" Then x.lClass = If(Trim(words(1)), "")

                            Case "CATEGORY-ASSISTED", "ASSISTED"
                                x.lAssisted = Trim(words(1))

                            Case "DUPLICATES"
                                x.lDuplicates = Trim(words(1))

                            Case "OPERATORS"
                                x.lOperators = Trim(words(1))

                            Case "NAME"
                                x.lName = Trim(words(1))

                            Case "ADDRESS"
                                ' Each address line is appended with a trailing comma. After the
                                ' loop the commas become line breaks.
                                x.lAddress = x.lAddress & Trim(words(1)) & ","

                            Case "EMAIL", "E-MAIL"
                                x.lEmail = Trim(words(1))

                            Case "QSO"
                                ' Tabs and runs of whitespace collapse to single spaces, so the
                                ' tab-separated lines that WriteQSOToTextFile writes split the
                                ' same way as space-separated ones.
                                words(1) = Regex.Replace(words(1).Replace(vbTab, " "), "\s+", " ").Trim()
                                Dim strDataline As String() = Trim(words(1)).Split(New Char() {" "c})
                                Dim intLastField As Integer = UBound(strDataline)
                                ' --- Lokituen käsittely ---
                                ' Korjataan vakiorivit (10 kenttää) ja avausriveissä ylimääräiset sarakkeet

                                If ClsStation.lClass = "D" Then
                                    ' Only for class "D", which has to appear in the header before
                                    ' the QSO lines. A line with eleven or more tokens loses a "1"
                                    ' or "10" points column at token index 5, then at index 6 of
                                    ' the shortened list. For example, an eleven-token line with
                                    ' "10" as its sixth token drops to ten tokens.
                                    If intLastField >= 10 Then
                                        Dim cols = strDataline.ToList()

                                        If cols.Count > 5 AndAlso (cols(5) = "1" OrElse cols(5) = "10") Then
                                            cols.RemoveAt(5)
                                            strDataline = cols.ToArray()
                                        End If

                                        If cols.Count > 6 AndAlso (cols(6) = "1" OrElse cols(6) = "10") Then
                                            cols.RemoveAt(6)
                                            strDataline = cols.ToArray()
                                        End If
                                    End If
                                End If


                                For i = 0 To UBound(strDataline)
                                    If Trim(strDataline(i)) <> "" Then
                                        ' At most eleven non-empty tokens are kept. Keys 1 to 10
                                        ' are mapped below and the eleventh is not used.
                                        If ColLineData.Count() < 11 Then
                                            ColLineData.Add(Trim(strDataline(i)))
                                        End If
                                    End If
                                Next i

                                ' A nine-token line gets a blank received exchange as its tenth
                                ' field. A line with fewer tokens fails the next test and rejects
                                ' the whole file.
                                If ColLineData.Count() = 9 Then
                                    ColLineData.Add("  ")
                                End If
                                If ColLineData.Count() < 10 Then
                                    ' The reader is closed before the move, because an open file
                                    ' cannot be deleted after copying. Closing again when the
                                    ' Using block ends does no harm.
                                    sr.Close()

                                    SubMoveToFailedFolder(strFilename)
                                    Exit Sub
                                End If

                                x.Add(x.Count + 1)
                                x(x.Count).BandX(ColLineData(1))
                                x(x.Count).ModeX(ColLineData(2))
                                x(x.Count).qWdate = ColLineData(3)
                                x(x.Count).qUtc = ColLineData(4)
                                ' ConDate turns the raw date and time tokens into qDate. qWdate
                                ' and qUtc keep the text as it appeared in the file.
                                x(x.Count).qDate = ConDate(ColLineData(3), ColLineData(4))
                                x(x.Count).qStation = ColLineData(5)
                                x(x.Count).qSnd = ColLineData(6)
                                x(x.Count).qMessageOut = ColLineData(7)
                                x(x.Count).qCallsign = ColLineData(8)
                                x(x.Count).qRvd = ColLineData(9)
                                x(x.Count).qMessageIn = ColLineData(10)

                                ' FcnChkFormat looks at entry 1, the first QSO, so a bad later QSO
                                ' line does not reject the file, and a bad first line rejects it
                                ' at once.
                                If FcnChkFormat(ClsStation) Then
                                    sr.Close()
                                    SubMoveToFailedFolder(strFilename)
                                    Exit Sub
                                End If

                        End Select

                    End If


                End While


                ' "Street 1,City," becomes "Street 1" and "City" on separate lines. A comma inside
                ' a single address line also turns into a line break.
                x.lAddress = x.lAddress.TrimEnd(","c, " "c)
                x.lAddress = x.lAddress.Replace(",", Environment.NewLine)
                x = Nothing
                sr.Close()

            End Using


            ' lCallsign comes from the CALLSIGN header. Only the file name is added here before
            ' saving.
            ClsStation.lFilename = strFilename
            ClsStation.SubSaveLog()

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            SubMoveToFailedFolder(strFilename)

        End Try
    End Sub


    ''' <summary>
    ''' Returns True when the first QSO fails a check, so True means reject. Sent and received
    ''' reports must start with "5", the time must be four characters, the mode must be CW, SSB or
    ''' PH, and the band text must be one of the listed five. For example, "599", "0930", "CW" and
    ''' 40 pass, while band 160 fails.
    ''' </summary>
    Private Function FcnChkFormat(ByVal station As ClsStation) As Boolean
        Dim blnError As Boolean = False
        Dim ValidModes As String() = {"CW", "SSB", "PH"}
        Dim ValidBands As String() = {"80", "40", "20", "15", "10"}

        If Left(station(1).qSnd, 1) <> "5" Then blnError = True
        If Left(station(1).qRvd, 1) <> "5" Then blnError = True
        If Len(station(1).qUtc) <> 4 Then blnError = True

        If Not ValidModes.Contains(station(1).qMode) Then blnError = True
        If Not ValidBands.Contains(CStr(station(1).qBand)) Then blnError = True


        Return blnError
    End Function

    Public Function ConDate(ByVal strDateData As String, ByVal strTimeData As String) As DateTime

        Dim strDate As String
        Dim dtmResult As DateTime
        Dim strTime As String = ""

        Try
            strDate = strDateData

            ' Date text is normalised by length. Five or six digits in DMMYY or DDMMYY order
            ' become DD.MM.20YY, and eight characters are split 2-2-4 with dashes. Seven and nine
            ' characters only get a leading zero. Other lengths, such as a ten-character
            ' YYYY-MM-DD, are passed on unchanged.
            Select Case Len(strDate)
                Case 5
                    strDate = "0" & strDate
                    strDate = AddCentury(strDate)
                Case 6
                    strDate = AddCentury(strDate)
                Case 7
                    strDate = "0" & strDate
                Case 8
                    strDate = Mid$(strDate, 1, 2) & "-" & Mid$(strDate, 3, 2) & "-" & Mid$(strDate, 5, 4)
                Case 9
                    strDate = "0" & strDate

            End Select

            strTime = strTimeData

            ' A three-digit time gets a leading zero, and then the first and last two characters
            ' form HH:MM:00, so "930" becomes "09:30:00".
            If Len(strTime) = 3 Then strTime = "0" & strTime
            strTime = Left(strTime, 2) & ":" & Right(strTime, 2) & ":00"
            Try

                ' CDate reads the text in the current culture's date order, so a day-first layout
                ' such as "DD.MM.YYYY" depends on the system culture.
                dtmResult = CDate(strDate & " " & strTime)
                Return dtmResult

            Catch ex As Exception
                ' An eight-character YYYYMMDD value split as 2-2-4 does not parse. When the first
                ' four characters are the current or previous year, the text is rebuilt as
                ' YYYY-MM-DD, reading the month after the dash for the ten-character form. Older
                ' years keep the failing text, so the exception reaches the outer catch.
                If Val(Left(strDateData, 4)) = Now.Year Or Val(Left(strDateData, 4)) = Now.Year - 1 Then
                    If Len(strDateData) = 10 Then
                        strDate = Left$(strDateData, 4) & "-" & Mid$(strDateData, 6, 2) & "-" & Right$(strDateData, 2)
                    Else
                        strDate = Left$(strDateData, 4) & "-" & Mid$(strDateData, 5, 2) & "-" & Right$(strDateData, 2)
                    End If
                End If
                dtmResult = CDate(strDate & " " & strTime)
                Return dtmResult
            End Try


        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            ' Last attempt, reading the original text as YYYYMMDD. If this also fails, the
            ' exception leaves the function.
            strDate = ConvertDate(strDateData)
            dtmResult = CDate(strDate & " " & strTime)
            Return dtmResult
        End Try
    End Function

    ''' <summary>
    ''' Builds a DateTime from ADIF QSO_DATE (YYYYMMDD) and TIME_ON. The time uses its first four
    ''' characters, so 0930 and 093015 both give 09:30:00.
    ''' </summary>
    Public Function ConDateADIF(ByVal strDateData As String, ByVal strTimeData As String) As DateTime
        Dim strDate As String
        Dim dtmResult As DateTime
        Dim strTime As String = ""

        Try
            ' ADIF dates are YYYYMMDD, which ConvertDate turns into DD.MM.YYYY.
            strDate = ConvertDate(strDateData)
            strTime = strTimeData
            ' A three-digit time is padded to four characters first, so "930" reads as 09:30.
            If Len(strTime) = 3 Then strTime = "0" & strTime
            strTime = Left(strTime, 2) & ":" & Mid(strTime, 3, 2) & ":00"
            dtmResult = CDate(strDate & " " & strTime)
            Return dtmResult
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            ' The catch repeats the same conversion, so a date that fails once throws again to the
            ' caller. In SubReadAdif that sends the file to the failed folder.
            strDate = ConvertDate(strDateData)
            dtmResult = CDate(strDate & " " & strTime)
            Return dtmResult
        End Try
    End Function

    ''' <summary>
    ''' Loads the Logs row and the QSOs of one callsign into ClsSationLog, with QSOs in date order
    ''' and keyed from 1. Errors are logged only, and the connection and cursor are restored in
    ''' Finally.
    ''' </summary>
    Public Sub ReadStationLog(ByVal strCallsign As String)

        Cursor.Current = Cursors.WaitCursor

        Dim rs As IDataReader
        Dim rs2 As IDataReader
        ' The log is loaded into the module-level ClsSationLog, where callers read it.
        ClsSationLog = New ClsSationLog
        Dim connSQL As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        '  Avataan tietokantayhteys
        connSQL.Open()
        ' Doubling single quotes keeps the callsign inside the SQL literal.
        rs = BasDataTools.ExecuteReader("Select * FROM Logs where lCallsign='" & Replace(strCallsign, "'", "''") & "'", connSQL)

        Try

            While rs.Read()


                Dim x As ClsSationLog = ClsSationLog
                x.lCallsign = BasDataTools.GetValueOrDefault(Of String)(rs, "lCallsign")
                x.lAddress = BasDataTools.GetValueOrDefault(Of String)(rs, "lAddress")
                x.lAssisted = BasDataTools.GetValueOrDefault(Of String)(rs, "lAssisted")
                x.lBand = BasDataTools.GetValueOrDefault(Of String)(rs, "lBand")
                x.lClass = BasDataTools.GetValueOrDefault(Of String)(rs, "lClass")
                x.lOperator = BasDataTools.GetValueOrDefault(Of String)(rs, "lOperator")
                ' The contest name is fixed, not read from the row.
                x.lContest = "NAVAL"
                x.lName = BasDataTools.GetValueOrDefault(Of String)(rs, "lname")
                x.lOperators = BasDataTools.GetValueOrDefault(Of String)(rs, "lOperators")
                x.lPower = BasDataTools.GetValueOrDefault(Of String)(rs, "lPower")
                x.lMode = BasDataTools.GetValueOrDefault(Of String)(rs, "lMode")
                x.lEmail = BasDataTools.GetValueOrDefault(Of String)(rs, "lEmail")
                x.lFilename = BasDataTools.GetValueOrDefault(Of String)(rs, "lFilename")

                x.lEl = BasDataTools.GetValueOrDefault(Of Integer)(rs, "lEl")
                x = Nothing

                Dim i As Integer = 1
                ' This second query runs for each matching Logs row and fills QSOs starting again
                ' at key 1.
                rs2 = BasDataTools.ExecuteReader("SELECT * FROM Qsos where qLogKey='" & Replace(strCallsign, "'", "''") & "' order by qDate", connSQL)
                While rs2.Read
                    ClsSationLog.Add(i)
                    ClsSationLog(i).qStation = BasDataTools.GetValueOrDefault(Of String)(rs2, "qStation")
                    ClsSationLog(i).qWdate = BasDataTools.GetValueOrDefault(Of String)(rs2, "qWdate")
                    ClsSationLog(i).qDate = BasDataTools.GetValueOrDefault(Of DateTime)(rs2, "qDate")
                    ClsSationLog(i).qUtc = BasDataTools.GetValueOrDefault(Of String)(rs2, "qUTC")
                    ClsSationLog(i).qCallsign = BasDataTools.GetValueOrDefault(Of String)(rs2, "qCallsign")
                    ClsSationLog(i).qMessageIn = BasDataTools.GetValueOrDefault(Of String)(rs2, "qMessageIn")
                    ClsSationLog(i).qMessageOut = BasDataTools.GetValueOrDefault(Of String)(rs2, "qMessageOut")
                    ClsSationLog(i).qRvd = BasDataTools.GetValueOrDefault(Of String)(rs2, "qRvd")
                    ClsSationLog(i).qSnd = BasDataTools.GetValueOrDefault(Of String)(rs2, "qSnd")
                    ' The stored band is a Long and is narrowed with CInt for qBand.
                    ClsSationLog(i).qBand = CInt(BasDataTools.GetValueOrDefault(Of Long)(rs2, "qBand"))
                    ClsSationLog(i).qMode = BasDataTools.GetValueOrDefault(Of String)(rs2, "qMode")
                    ClsSationLog(i).qDupe = BasDataTools.GetValueOrDefault(Of Integer)(rs2, "qDupe")

                    i = i + 1
                End While
                rs2.Close()
            End While

            rs.Close()
            Dim sd(10) As String
            Dim ld(10) As Integer

            ld(0) = ClsSationLog.lmultiplayers
            ld(1) = ClsSationLog.lPoints
            ld(2) = ClsSationLog.lQsos
            ld(3) = ClsSationLog.lScoretotal
            ld(4) = ClsSationLog.lPoints

            sd(0) = ClsSationLog.lMember
            sd(1) = ClsSationLog.lDuplicates
            sd(2) = ClsSationLog.lOpBand
            sd(3) = ClsSationLog.lOpMode

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        Finally

            connSQL.Close()
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    Public Sub SubUpdateReferenceINLogs()

        Cursor.Current = Cursors.WaitCursor

        Dim rs As IDataReader
        Dim ClsSationLog = New ClsSationLog
        Dim ColStationsWithoutReference = New Collection
        Dim connSQL As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        '  Avataan tietokantayhteys
        connSQL.Open()
        ' Empty and NULL references both count as missing.
        rs = BasDataTools.ExecuteReader("Select lCallsign FROM Logs where lReference = '' OR lReference IS NULL", connSQL)

        Try

            While rs.Read()


                With ClsSationLog
                    ColStationsWithoutReference.Add(BasDataTools.GetValueOrDefault(Of String)(rs, "lCallsign"))

                End With
            End While
            ' Callsigns are collected and the reader is closed before any UPDATE runs, so the Logs
            ' table is not changed while it is still being read.
            rs.Close()
            Dim i As Integer
            If ColStationsWithoutReference.Count > 0 Then

                For i = 1 To ColStationsWithoutReference.Count
                    ' FcnOutMessageNro returns "N/A" when no single member-style reference can be
                    ' found. That value is stored, so the row no longer matches the
                    ' empty-reference query on the next run.
                    Dim strReference As String = FcnOutMessageNro(CStr(ColStationsWithoutReference(i)))

                    Dim strSql As String = "Update Logs set lReference='" & Replace(strReference, "'", "''") & "' where lCallsign='" & Replace(CStr(ColStationsWithoutReference(i)), "'", "''") & "'"
                    BasDataTools.UpdateWithSQL(strSql, False)

                Next i

            End If


        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        Finally

            connSQL.Close()
            Cursor.Current = Cursors.Default
        End Try

    End Sub


    Public Function FcnOutMessageNro(ByVal strCallsign As String) As String

        Dim rs As IDataReader
        Dim strNro As String = ""
        Dim connSQL As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        connSQL.Open()

        Try
            ' GROUP BY gives one row per distinct sent exchange of this station.
            rs = BasDataTools.ExecuteReader("select qMessageOut from Qsos where qStation ='" & Replace(strCallsign, "'", "''") & "' Group by qMessageOut", connSQL)


            Dim i As Integer = 0
            While rs.Read()
                strNro = rs("qMessageOut").ToString()
                i = i + 1

            End While

            rs.Close()
            ' A reference is returned only when the station sent exactly one distinct exchange and
            ' that exchange is member-style. For example, "XY12" throughout gives "XY12", while a
            ' mix of "XY12" and "XY 12" gives two groups and "N/A".
            If i = 1 Then
                If FcnMemberMessage(strNro) Then
                    Return strNro
                Else
                    Return "N/A"
                End If

            Else
                Return "N/A"
            End If
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return "N/A"
        Finally

            connSQL.Close()
            Cursor.Current = Cursors.Default
        End Try

    End Function

    Public Function FcnNextFreeMessageNro() As Integer

        Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)

        '  Avataan tietokantayhteys
        conn.Open()

        Try

            Dim cmd As New OleDbCommand("SELECT Max(MsgOut) FROM Qsos", conn)
            ' Returns the current maximum itself. On an empty table Max gives DBNull, which CInt
            ' cannot convert, so the catch returns 0.
            Return CInt(cmd.ExecuteScalar) ' Käytetään ExecuteScalar- metodia koska haemme vain yhden solun arvon tietokannasta.

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return 0
        Finally
            ' Suljetaan tietokantayhteys
            conn.Close()
        End Try

    End Function

    Public Function FcnPoints(ByVal strMessageIn As String) As Integer
        ' Ten points for a member-style received exchange, one otherwise. For example, "xy12" is
        ' upper-cased before the test, and a plain serial scores 1.
        Select Case UCase(Left(strMessageIn, 2))
            Case "MI", "FN", "GR", "IN", "MA", "MF", "CA", "PN", "RN", "YO"
                FcnPoints = 10
            Case Else
                FcnPoints = 1
        End Select
    End Function

    Public Function FcnPointsSWL(ByVal strMessageIn As String, ByVal strMessageOut As String) As Integer
        ' Starts at one point and becomes ten if either exchange is member-style. Both
        ' member-style still give 10, not 20.
        Dim lngPoints As Integer = 1

        Select Case UCase(Left(strMessageIn, 2))
            Case "MI", "FN", "GR", "IN", "MA", "MF", "CA", "PN", "RN", "YO"
                lngPoints = 10
        End Select


        Select Case UCase(Left(strMessageOut, 2))
            Case "MI", "FN", "GR", "IN", "MA", "MF", "CA", "PN", "RN", "YO"
                lngPoints = 10
        End Select

        Return lngPoints

    End Function
    Public Sub SubWriteCabrillo(ByVal strCall As String)

        Dim SaveFileDialog1 As New SaveFileDialog

        SaveFileDialog1.FileName = LCase(strCall) & ".cbr"
        SaveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        SaveFileDialog1.Filter = "Cabrillo files (*.cbr)|*.cbr"

        ' This second assignment replaces the first, so the dialog opens in the application's
        ' folder.
        SaveFileDialog1.InitialDirectory = Application.StartupPath
        ' A cancelled dialog writes nothing.
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then WriteQSOToTextFile(SaveFileDialog1.FileName)
    End Sub

    ''' <summary>
    ''' Writes the whole Qsos table as a Cabrillo log. Header values come from Parameters, not from
    ''' the QSOs, and every QSO line carries the own callsign from Parameters. Errors are logged
    ''' and shown.
    ''' </summary>
    Public Sub WriteQSOToTextFile(ByVal filePath As String)
        ' The connection is opened outside Try, so a failed open goes to the caller. Once inside
        ' Try, the Finally block closes it.
        Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        conn.Open()

        Try
            ' Luodaan tietolähde
            Dim adoRs As IDataReader = BasDataTools.ExecuteReader("SELECT * FROM qsos", conn)

            ' Tarkistetaan RecordSetin
            If adoRs Is Nothing Then
                Throw New ArgumentException("Rs cannot be null or empty and must be positioned before the first record.")
            End If

            ' Tarkistetaan tiedoston nimi
            If String.IsNullOrEmpty(filePath) Then
                Throw New ArgumentException("filePath cannot be null or empty.")
            End If

            ' Poistetaan vanha tiedosto
            If File.Exists(filePath) Then
                LogTrace("Deleting old Cabrillo file...")
                ' Any earlier file at this path is removed before the new one is written.
                File.Delete(filePath)
            End If

            Using tw As New StreamWriter(filePath)
                ' Kirjoitetaan otsikkotiedot
                tw.WriteLine("START-OF-LOG: 3.0")
                tw.WriteLine("CONTEST:INTERNATIONAL NAVAL CONTEST")
                tw.WriteLine("CALLSIGN:" & Parameters.parCallsign)
                tw.WriteLine("NAME:" & Parameters.parName)
                tw.WriteLine("MEMBER-NRO:" & Parameters.parMemberNro)
                ' CrLf- or LF-separated lines become one comma list with the trailing comma trimmed,
                ' because a Cabrillo header value must fit on one line.
                tw.WriteLine("ADDRESS:" & Parameters.parAddress.Replace(vbCrLf, ",").Replace(vbLf, ",").TrimEnd(","c))
                tw.WriteLine("EMAIL:" & Parameters.parEmail)
                tw.WriteLine("OPERATORS:" & Parameters.parOperators.Replace(vbCrLf, ",").Replace(vbLf, ",").TrimEnd(","c))
                tw.WriteLine("CLASS-INFO:" & Parameters.parClass)
                tw.WriteLine("CREATED-BY: Naval Logger")

                ' Käydään läpi kaikki QSO:t RecordSetissä
                While adoRs.Read()
                    ' Hae rivin tiedot
                    ' qBand, qMode, qUtc, qStation, qSnd, qMessageOut, qCallsign, qRvd, qMsgIn
                    Dim qBand As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qBand")
                    Dim qMode As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qMode")
                    ' The date text follows the shared strDateformat, and the time comes from the
                    ' same qDate as HHmm.
                    Dim qDate As String = Format(BasDataTools.GetValueOrDefault(Of DateTime)(adoRs, "qDate"), strDateformat)
                    Dim qUtc As String = Format(BasDataTools.GetValueOrDefault(Of DateTime)(adoRs, "qDate"), "HHmm")
                    ' The station column is the own callsign from Parameters for every line, not a
                    ' value read from the row.
                    Dim qStation As String = Parameters.parCallsign
                    Dim qSnd As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qSent")
                    Dim qMsgOut As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qMsgOut")
                    Dim qCallsign As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qCallsign")
                    Dim qRvd As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qReceived")
                    ' The ten values are joined with tabs after "QSO:" in band, mode, date, time,
                    ' station, sent report, sent exchange, worked call, received report and
                    ' received exchange order. This is the field order that the Cabrillo readers
                    ' map back by position.
                    Dim qMsgIn As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qMsgIn")


                    ' Muotoillaan QSO rivi Cabrillo-vaatimusten mukaisesti
                    Dim qsoLine = "QSO:" & String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}", qBand & vbTab, qMode & vbTab, qDate & vbTab, qUtc & vbTab, qStation & vbTab, qSnd & vbTab, qMsgOut & vbTab, qCallsign & vbTab, qRvd & vbTab, qMsgIn)

                    ' Kirjoitetaan QSO tiedostoon
                    tw.WriteLine(qsoLine)
                End While

                ' Kirjoitetaan lopputieto
                tw.WriteLine("END-OF-LOG:")
                tw.Close()
            End Using


            ' The reader is closed after the file is finished. The connection closes in Finally
            ' even when writing fails.
            adoRs.Close()

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            MsgBox(ex.Message)
        Finally
            conn.Close()
        End Try
    End Sub
    Public Sub SubWriteADIF(ByVal strCall As String)

        Dim SaveFileDialog1 As New SaveFileDialog

        SaveFileDialog1.FileName = LCase(strCall) & ".adi"
        SaveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        SaveFileDialog1.Filter = "ADIF files (*.adi)|*.adi"

        SaveFileDialog1.InitialDirectory = Application.StartupPath
        ' A cancelled dialog writes nothing, and the second InitialDirectory above replaces the
        ' first.
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then WriteADIFFile(SaveFileDialog1.FileName)

    End Sub

    Public Sub WriteADIFFile(ByVal filePath As String)

        Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        conn.Open()

        Try

            '  Luodaan tietolähde
            Dim adoRs As IDataReader = BasDataTools.ExecuteReader("SELECT * FROM qsos", conn)

            ' Tarkistetaan RecordSetin
            If adoRs Is Nothing Then
                Throw New ArgumentException("adoRs cannot be null or empty and must be positioned before the first record.")
            End If
            ' Tarkistetaan tiedoston nimi
            If String.IsNullOrEmpty(filePath) Then
                Throw New ArgumentException("filePath cannot be null or empty.")
            End If

            ' Poistetaan vanha tiedosto
            If File.Exists(filePath) Then
                LogTrace("Deleting old ADIF file...")
                File.Delete(filePath)
            End If

            ' The text before <EOH> is a free-form header. The LOG_PGM and LOG_VER tags take their
            ' lengths from Len of the same string, so the declared and actual lengths agree.
            Using tw As New StreamWriter(filePath)
                tw.WriteLine("ADIF Export from N0CALL's Naval Contest Logger")
                tw.WriteLine("Written by N0CALL John Smith")
                tw.WriteLine("www.navallogger.example")
                tw.WriteLine("Log exported on:" & Format(Now, "MM-dd-yyyy HH:mm"))
                tw.WriteLine("<LOG_PGM:" & Len("Naval Logger Contest Log") & ">" & "Naval Logger Contest Log")
                tw.WriteLine("<LOG_VER:" & Len(My.Application.Info.Version.ToString()) & ">" & My.Application.Info.Version.ToString())
                tw.WriteLine("<EOH>")
                tw.WriteLine("")

                While adoRs.Read()
                    ' "m" is appended to the stored band, so 80 becomes "80m". SubReadAdif drops
                    ' the last character again and gets back "80".
                    Dim qBand As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qBand") & "m"
                    Dim qMode As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qMode")
                    Dim qDate As String = Format(BasDataTools.GetValueOrDefault(Of DateTime)(adoRs, "qDate"), "yyyyMMdd")
                    ' TIME_ON is written with seconds, as HHmmss. ConDateADIF reads only the first
                    ' four characters when the file is read back.
                    Dim qUtc As String = Format(BasDataTools.GetValueOrDefault(Of DateTime)(adoRs, "qDate"), "HHmmss")
                    Dim qStation As String = Parameters.parCallsign
                    Dim qSnd As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qSent")
                    Dim qMsgOut As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qMsgOut")
                    Dim qCallsign As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qCallsign")
                    Dim qRvd As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qReceived")
                    Dim qMsgIn As String = BasDataTools.GetValueOrDefault(Of String)(adoRs, "qMsgIn")
                    Dim qCmnt As String = "NAVAL"


                    ' Each field is written on its own line with its length from Len, which is 0
                    ' for an empty or Nothing value. A record ends with an <EOR> line, the
                    ' field-per-line layout that SubReadAdif handles.
                    tw.WriteLine("<CALL:" & Len(qCallsign) & ">" & qCallsign)
                    tw.WriteLine("<QSO_DATE:8>" & qDate)
                    tw.WriteLine("<TIME_ON:6>" & qUtc)
                    tw.WriteLine("<BAND:" & Len(qBand) & ">" & qBand)
                    tw.WriteLine("<MODE:" & Len(qMode) & ">" & qMode)
                    tw.WriteLine("<STATION_CALLSIGN:" & Len(qStation) & ">" & qStation)
                    tw.WriteLine("<RST_SENT:" & Len(qSnd) & ">" & qSnd)
                    tw.WriteLine("<RST_RCVD:" & Len(qRvd) & ">" & qRvd)
                    tw.WriteLine("<SRX_STRING:" & Len(qMsgIn) & ">" & qMsgIn)
                    tw.WriteLine("<STX_STRING:" & Len(qMsgOut) & ">" & qMsgOut)
                    tw.WriteLine("<COMMENT:" & Len(qCmnt) & ">" & qCmnt)
                    tw.WriteLine("<CONTEST_ID:5>NAVAL")
                    tw.WriteLine("<EOR>")
                    tw.WriteLine("")

                End While

                tw.Close()

            End Using
            adoRs.Close()

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            MsgBox(ex.Message)
        Finally
            conn.Close()
        End Try
    End Sub

    Public Function FcnFirstMessage(ByVal strCallsign As String) As String

        Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        conn.Open()

        Try
            ' GROUP BY gives the distinct received exchanges of this callsign. With no ORDER BY,
            ' which one TOP 1 returns is left to the database, and errors return "".
            Dim cmd As New OleDbCommand("SELECT TOP 1 qMsgIn FROM qsos WHERE qCallsign='" & Replace(strCallsign, "'", "''") & "' group by qMsgIn", conn)
            Return CStr(cmd.ExecuteScalar())
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return ""
        Finally
            conn.Close()
        End Try

    End Function

    Public Function FcnTotalQsos() As Long
        Using conn As IDbConnection = CreateConnection(BasDataTools.strConnectCommand)
            Try
                conn.Open()
                Dim cmd As IDbCommand = conn.CreateCommand()
                cmd.CommandText = "SELECT COUNT(*) FROM qsos"
                Dim result = cmd.ExecuteScalar()
                ' Counts every row in qsos with no filter.
                Return If(result IsNot DBNull.Value, Convert.ToInt64(result), 0)

            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in method " & methodName & ": " & ex.Message)
                Return 0
            End Try
        End Using
    End Function
    Public Function Fcn10pQsos() As Integer
        Using conn As IDbConnection = CreateConnection(BasDataTools.strConnectCommand)
            Try
                conn.Open()
                Dim cmd As IDbCommand = conn.CreateCommand()
                ' Counts rows whose qPoints is exactly 10, across the whole table.
                cmd.CommandText = "SELECT COUNT(*) FROM qsos WHERE qPoints = 10"

                Dim result = cmd.ExecuteScalar()                ' This method executes the query and returns the scalar value from the query. Scalar value is typically a single value like a count, sum, or a single record field value. It returns a value of type Object.

                Return If(result IsNot DBNull.Value, Convert.ToInt32(result), 0)

            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in method " & methodName & ": " & ex.Message)
                Return 0
            End Try
        End Using
    End Function

    Public Function FcnName(ByVal strCallsign As String) As String

        Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        conn.Open()

        Dim cmd As New OleDbCommand("SELECT lName FROM Logs where lCallsign='" & Replace(strCallsign, "'", "''") & "'", conn)

        Try

            ' The query runs once for the DBNull test and again to get the value.
            If cmd.ExecuteScalar() Is DBNull.Value Then
                ' Ei kentän arvoa, palautetaan tyhjä merkkijono
                Return ""
            Else
                Return CStr(cmd.ExecuteScalar())
            End If

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return ""
        Finally
            conn.Close()
        End Try

    End Function


    Public Function FcnMultiPlayers() As Long
        ' DISTINCT in the inner query means repeated ten-point QSOs with one callsign count once.
        ' For example, ten-point QSOs with A, A and B give 2.
        Dim query As String = "SELECT COUNT(*) FROM (SELECT DISTINCT qCallsign FROM Qsos WHERE qPoints = 10) AS t"

        Using conn As IDbConnection = CreateConnection(BasDataTools.strConnectCommand)
            Try
                conn.Open()
                Dim cmd As IDbCommand = conn.CreateCommand()
                cmd.CommandText = query

                Dim result = cmd.ExecuteScalar()
                If result IsNot Nothing AndAlso Not IsDBNull(result) Then
                    Return Convert.ToInt64(result)
                Else
                    Return 0L
                End If

            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in method " & methodName & ": " & ex.Message)
                Return 0L
            End Try
        End Using
    End Function

    Public Function Fcn1pQsos() As Long
        Using conn As IDbConnection = CreateConnection(BasDataTools.strConnectCommand)
            Try
                conn.Open()
                Dim cmd As IDbCommand = conn.CreateCommand()
                ' Counts rows whose qPoints is exactly 1. Rows with any other value are in neither
                ' this count nor Fcn10pQsos.
                cmd.CommandText = "SELECT COUNT(*) FROM qsos WHERE qPoints = 1"

                Dim result = cmd.ExecuteScalar() ' This method executes the query and returns the scalar value from the query. Scalar value is typically a single value like a count, sum, or a single record field value. It returns a value of type Object.
                Return If(result IsNot DBNull.Value, Convert.ToInt64(result), 0L)

            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in method " & methodName & ": " & ex.Message)
                Return 0L
            End Try
        End Using
    End Function
    Public Sub SubReadContestParameters()

        Try
            ' This reads from SQL Server, so CreateConnection must give back a SqlConnection for
            ' this string. The SqlCommand below takes it through an implicit conversion.
            Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.connectionStringSQL)

            '  Avataan tietokantayhteys
            conn.Open()
            Dim cmdSql As New SqlClient.SqlCommand("SELECT * FROM ContestParameters", conn)
            Dim rs As SqlClient.SqlDataReader = cmdSql.ExecuteReader()
            'Table definition
            '[ContestName] [Nchar] (20) NULL,
            '[Begin] [smalldatetime] NOT NULL,
            '[Ending] [smalldatetime] NOT NULL,
            '[Dedline] [smalldatetime] NOT NULL,
            '[Allowelog] [int] NULL,
            '[Allowtest] [int] NULL,
            '[Allowreply] [int] NULL,
            '[smtp] [nchar] (50) NULL,
            '[smtppwd] [nchar] (50) NULL,
            '[frommail] [nchar] (100) NULL,
            '[smtpport] [int] NULL,
            '[servicerunning] [int] NULL

            While rs.Read()

                ' When there are several rows the last one wins. A failed load is only logged, and
                ' the fields keep their previous values.
                ContestStartTime = BasDataTools.GetValueOrDefault(Of DateTime)(rs, "Begin")
                ContestEndTime = BasDataTools.GetValueOrDefault(Of DateTime)(rs, "Ending")
                ContestDeadLine = BasDataTools.GetValueOrDefault(Of DateTime)(rs, "Dedline")
                AllowELogs = BasDataTools.GetValueOrDefault(Of Integer)(rs, "Allowelog")
                AllowTest = BasDataTools.GetValueOrDefault(Of Integer)(rs, "AllowTest")
                AllowReply = BasDataTools.GetValueOrDefault(Of Integer)(rs, "Allowreply")
                SmtpServer = BasDataTools.GetValueOrDefault(Of String)(rs, "smtp")
                SmtpPWD = BasDataTools.GetValueOrDefault(Of String)(rs, "smtppwd")
                FromMail = BasDataTools.GetValueOrDefault(Of String)(rs, "frommail")
                SmtpPort = BasDataTools.GetValueOrDefault(Of Integer)(rs, "smtpport")
                ContestName = BasDataTools.GetValueOrDefault(Of String)(rs, "contestname")
                ServiceRunning = BasDataTools.GetValueOrDefault(Of Integer)(rs, "servicerunning")
                MembersUpdatedOnServer = Format(BasDataTools.GetValueOrDefault(Of DateTime)(rs, "membersupdated"), "dd.MM.yyyy")
            End While

            ' Suljetaan tietokantayhteys
            rs.Close()
            conn.Close()

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        End Try

    End Sub

    Public Sub SaveContestData()
        ' Only the start and end are checked against each other; the deadline is not validated.
        If ContestStartTime > ContestEndTime Then
            MsgBox("Contest Start Time must be less than Contest End Time", vbExclamation, "Contest Time")
            Return
        End If
        ' Luodaan tietokantayhteys palvelimen tietokantaan
        Dim conn As New SqlClient.SqlConnection(BasDataTools.connectionStringSQL)
        '  Avataan tietokantayhteys
        conn.Open()

        ' The UPDATE has no WHERE clause, so it sets every row of ContestParameters. Begin is
        ' bracketed because it is a reserved word in SQL Server. SMTP and mail settings are not
        ' written.
        Dim strSql As String = "Update ContestParameters set " _
       & "AllowTest=" & CStr(AllowTest) & ", " _
       & "Allowelog=" & CStr(AllowELogs) & ", " _
       & "Allowreply=" & CStr(AllowReply) & "," _
       & "[Begin]='" & SQLPvm(ContestStartTime) & "'," _
       & "[Ending]='" & SQLPvm(ContestEndTime) & "'," _
       & "[Dedline]='" & SQLPvm(ContestDeadLine) & "'"
        ' No error handling here, so a failed open or update goes to the caller, and the success
        ' message is not shown.
        UpDataWithSQLserver(conn, strSql)

        conn.Close()
        MsgBox("Parameters Updated Successfull!" & vbLf, vbInformation, "Contest Parameters")

    End Sub

    Public Sub SubDeleteELogsonServer()

        ' Luodaan tietokantayhteys palvelimen tietokantaan
        Dim conn As New SqlClient.SqlConnection(BasDataTools.connectionStringSQL)
        '  Avataan tietokantayhteys
        conn.Open()
        ' Every server E-Log and E-QSO row is deleted with no confirmation here. The two deletes
        ' run separately, so a failure on the second leaves ELogs already emptied.
        UpDataWithSQLserver(conn, "Delete from ELogs")
        UpDataWithSQLserver(conn, "Delete from EQsos")
        conn.Close()
        MsgBox("All E-Logs Deleted" & vbLf, vbInformation, "All gone")

    End Sub

    Public Sub TurnElogVisible(Optional ByVal Condition As Integer = 0, Optional ByVal strCallsign As String = "")

        ' Luodaan tietokantayhteys palvelimen tietokantaan
        Dim conn As New SqlClient.SqlConnection(BasDataTools.connectionStringSQL)
        Dim strSql As String = ""
        ' With a callsign only that station's E-Logs change; with an empty callsign every E-Log
        ' gets the new readed value.
        If strCallsign <> "" Then
            strSql = "Update Elogs set readed=" & CStr(Condition) & " where lcallsign='" & Replace(strCallsign, "'", "''") & "'"

        Else
            strSql = "Update Elogs set readed=" & CStr(Condition)
        End If

        '  Avataan tietokantayhteys
        conn.Open()
        UpDataWithSQLserver(conn, strSql)
        conn.Close()
        ' Condition 0 is reported as waiting to read, and any other value as read.
        If Condition = 0 Then
            MsgBox("E-Logs turned Waiting to read" & vbLf, vbInformation, "E-Log rules")
        Else
            MsgBox("E-Logs turned Readed" & vbLf, vbInformation, "E-Log rules")
        End If

    End Sub

    Public Function FcnDeadlineOver() As Boolean
        ' Strictly later than the deadline, so the exact deadline moment still counts as in time.
        If Now > ContestDeadLine Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function FcnContestStarted() As Boolean
        ' Strictly later than the start, so the exact start moment returns False.
        If Now > ContestStartTime Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function FcnQsoTime(ByVal QsoTime As DateTime) As Boolean
        Try
            ' Both ends are inclusive, so a QSO logged exactly at the end time is still inside the
            ' contest.
            Return (QsoTime >= ContestStartTime AndAlso Not QsoTime > ContestEndTime)
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
            Return False
        End Try

    End Function

    Public Function FcnCheckQsosDateTimes() As Boolean
        Dim rowCountAll As Integer = GetRowCountOld("Select id from Qsos")
        ' Invariant culture with Access # delimiters gives a date literal that does not depend on
        ' the system locale. BETWEEN includes both ends.
        Dim rowCountFiltered As Integer = GetRowCountOld(
        "SELECT id FROM Qsos WHERE qDate BETWEEN #" & ContestStartTime.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "# AND #" & ContestEndTime.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#")
        ' True when every QSO lies inside the contest period. An empty table gives 0 and 0, which
        ' also counts as True.
        If rowCountAll = rowCountFiltered Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function FcnCheckContestTime() As Boolean
        ' Inclusive at both ends, like FcnQsoTime.
        If DateTime.Now >= ContestStartTime And DateTime.Now <= ContestEndTime Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function FcnCheckAllowTest() As Integer


        Using conn As New SqlClient.SqlConnection(BasDataTools.connectionStringSQL)
            Try
                conn.Open()
                Using cmd As New SqlClient.SqlCommand("SELECT AllowTest FROM ContestParameters", conn)

                    Dim result = cmd.ExecuteScalar() '  METHOD executes the query and returns the scalar value from the query. Scalar value is typically a single value like a count, sum, or a single record field value. It returns a value of type Object.

                    ' ExecuteScalar takes the first column of the first row. NULL, no row or an
                    ' error all give 0.
                    Return If(result IsNot Nothing AndAlso Not IsDBNull(result), Convert.ToInt32(result), 0)
                End Using
            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in method " & methodName & ": " & ex.Message)
                Return 0
            End Try
        End Using
    End Function

    Public Function FcnCallFromReferenceAcces(ByVal Station As String, ByVal strReference As String) As String

        Dim i As Integer, intSuff As Integer
        Dim strPref As String
        Dim strCall As String = ""


        Try
            strPref = UCase(Left(strReference, 2))
            ' Right with a negative length throws for references shorter than two characters, and
            ' CInt throws on a tail that is not a number. The catch returns "" and logs the
            ' station and reference with the error.
            intSuff = CInt(Right(strReference, Len(strReference) - 2))
            For i = 1 To Members.Count

                ' The first member in list order with this prefix and suffix wins, and the loop
                ' stops there.
                If Members(i).Pref = strPref And Members(i).Suff = intSuff Then
                    strCall = Members(i).Callsign
                    Exit For
                End If

            Next i
            FcnCallFromReferenceAcces = strCall
        Catch ex As Exception

            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & Station & " " & strReference & " " & methodName & ": " & ex.Message)
            Return ""
        End Try

    End Function

    Function CheckIfDataBaseExist(ByVal strDatabase As String, ByVal strDatabaseCopy As String) As Boolean

        ' Both paths are relative to the application's startup folder.
        Dim strCopySource = Path.Combine(System.Windows.Forms.Application.StartupPath, strDatabaseCopy)
        Dim strCopyDestination As String = Path.Combine(System.Windows.Forms.Application.StartupPath, strDatabase)

        Try

            ' An existing database is kept as it is and is not overwritten by the copy.
            If File.Exists(strCopyDestination) Then
                Return True
            End If

            ' Copies the bundled copy to the database name only when the database is missing.
            ' False means neither file exists or the copy failed.
            If File.Exists(strCopySource) Then
                File.Copy(strCopySource, strCopyDestination, True) ' Copy the database to the destination path and overwrite if it already exists.
                Return True
            End If

            Return False

        Catch
            Return False
        End Try
    End Function
    Public Sub WriteCabrilloFromElog(ByVal LogFile As ClsStation)

        ' "/" is a path separator, so "XX1XX/P" becomes the file name "xx1xx_p e-log.cbr".
        Dim strCallsign As String = Replace(LogFile.lCallsign, "/", "_")


        Dim strFilePath As String = Path.Combine(strReadedFolder, LCase(strCallsign) & " E-log" & ".cbr")

        Try
            If File.Exists(strFilePath) Then
                LogTrace("Deleting old Cabrillo file...")
                File.Delete(strFilePath)
            End If


            Using sw As New StreamWriter(strFilePath)
                sw.WriteLine("START-OF-LOG: 3.0")
                sw.WriteLine("CONTEST:INTERNATIONAL NAVAL CONTEST")
                sw.WriteLine("CALLSIGN:" & LogFile.lCallsign)
                sw.WriteLine("NAME:" & LogFile.lName)
                sw.WriteLine("MEMBER-NRO:" & LogFile.lReference)
                ' Header values are written as stored in LogFile, with no flattening of line
                ' breaks in the address.
                sw.WriteLine("ADDRESS:" & LogFile.lAddress)
                sw.WriteLine("EMAIL:" & LogFile.lEmail)
                sw.WriteLine("OPERATORS:" & LogFile.lOperators)
                sw.WriteLine("CLASS-INFO:" & LogFile.lClass)

                sw.WriteLine("CREATED-BY: N0CLUB E-Log")

                Dim i As Integer
                ' QSO lines follow the same tab layout as WriteQSOToTextFile, but the station
                ' column comes from each QSO's qStation rather than from Parameters.
                For i = 1 To CInt(LogFile.Count)
                    Dim qBand As String = CStr(LogFile(i).qBand)
                    Dim qMode As String = LogFile(i).qMode
                    ' The date uses the shared strDateformat, and the time is HHmm from the same
                    ' qDate.
                    Dim qDate As String = Format(LogFile(i).qDate, strDateformat)
                    Dim qTime As String = Format(LogFile(i).qDate, "HHmm")
                    Dim qStation As String = LogFile(i).qStation
                    Dim qSnd As String = LogFile(i).qSnd
                    Dim qMsgOut As String = LogFile(i).qMessageOut
                    Dim qCallsign As String = LogFile(i).qCallsign
                    Dim qRvd As String = LogFile(i).qRvd
                    Dim qMsgIn As String = LogFile(i).qMessageIn

                    Dim qsoLine As String = "QSO:" & String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}", qBand & vbTab, qMode & vbTab, qDate & vbTab, qTime & vbTab, qStation & vbTab, qSnd & vbTab, qMsgOut & vbTab, qCallsign & vbTab, qRvd & vbTab, qMsgIn)
                    sw.WriteLine(qsoLine)

                Next i


                sw.WriteLine("END-OF-LOG:")
                sw.Close()
            End Using


        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        End Try

    End Sub
    Public Function ExtractCallsign(ByVal callsignWithSuffix As String) As String
        ' With no "/" the callsign is returned unchanged.
        If InStr(callsignWithSuffix, "/") = 0 Then Return callsignWithSuffix

        Dim arr As String() = callsignWithSuffix.Split("/"c)

        If UBound(arr) < 1 Then Return callsignWithSuffix

        ' The longer of the first two parts is returned, and an equal length goes to the second.
        ' For example, "XX1XX/P" and "XY/XX1XX" both give "XX1XX", "AB/CD" gives "CD", and any
        ' third part is ignored.
        Return If(Len(arr(0)) > Len(arr(1)), arr(0), arr(1))
    End Function

    Public Sub SubCreateClubCallList()
        Dim strFilePath As String = IO.Path.Combine(strAppFolder, "Navy clubcallsigns.txt")

        Try
            ' False means overwrite, so each run replaces the earlier list.
            Using writer As New StreamWriter(strFilePath, False)
                ' PadRight(10) lines up the columns for callsigns up to ten characters; longer
                ' ones are not cut.
                writer.WriteLine("Navyclub".PadRight(10) & vbTab & "Reference")

                Using conn As New SqlClient.SqlConnection(BasDataTools.connectionStringSQL)
                    conn.Open()

                    ' The list comes from the server's Clubs table, not from the local one that
                    ' GetAllClubs reads.
                    Dim strSql As String = "SELECT Callsign, Reference FROM Clubs ORDER BY Callsign"
                    Using cmd As New SqlClient.SqlCommand(strSql, conn)
                        Using rs As SqlClient.SqlDataReader = cmd.ExecuteReader()
                            While rs.Read
                                Dim callsign = BasDataTools.GetValueOrDefault(Of String)(rs, "Callsign").Trim()
                                Dim reference = BasDataTools.GetValueOrDefault(Of String)(rs, "Reference").Trim()
                                writer.WriteLine(callsign.PadRight(10) & vbTab & reference)
                            End While
                        End Using
                    End Using
                End Using
            End Using

            ' Opens the finished file in Notepad. A failure to start it is caught and logged.
            Process.Start("notepad.exe", strFilePath)

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
        End Try


    End Sub

    Public Sub SubCreateReplyList()
        Dim strFilePath As String = IO.Path.Combine(strAppFolder, "E-Log replys.txt")

        Try
            Using writer As New StreamWriter(strFilePath, False)
                writer.WriteLine("Station " & vbTab & "Replytime")

                Using conn As New SqlClient.SqlConnection(BasDataTools.connectionStringSQL)
                    conn.Open()

                    ' Newest replies come first.
                    Dim strSql As String = "SELECT station, savetime FROM ElogReplys ORDER BY savetime DESC"
                    Using cmd As New SqlClient.SqlCommand(strSql, conn)
                        Using rs As SqlClient.SqlDataReader = cmd.ExecuteReader()
                            While rs.Read
                                Dim station = BasDataTools.GetValueOrDefault(Of String)(rs, "station").Trim()
                                ' The time is written with the current culture's ToString format.
                                Dim savedtime = BasDataTools.GetValueOrDefault(Of DateTime)(rs, "savetime").ToString()
                                writer.WriteLine(station.PadRight(10) & vbTab & savedtime)
                            End While
                        End Using
                    End Using
                End Using
            End Using

            Process.Start("notepad.exe", strFilePath)

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
        End Try
    End Sub

    Public Sub SubCreateEmailListfromSQLServer()
        Dim strFilePath As String = IO.Path.Combine(strAppFolder, "Emails from SQL Server.txt")

        Try
            Using writer As New StreamWriter(strFilePath, False)
                writer.WriteLine("Callsign".PadRight(10) & vbTab & "Name".PadRight(50) & vbTab & "Email")

                Using conn As New SqlClient.SqlConnection(BasDataTools.connectionStringSQL)
                    conn.Open()

                    Dim strSql As String = "SELECT Callsign, Name, email FROM stationemails ORDER BY Callsign"
                    Using cmd As New SqlClient.SqlCommand(strSql, conn)
                        Using rs As SqlClient.SqlDataReader = cmd.ExecuteReader()
                            While rs.Read()
                                Dim callsign = BasDataTools.GetValueOrDefault(Of String)(rs, "Callsign").Trim()
                                Dim name = BasDataTools.GetValueOrDefault(Of String)(rs, "Name").Trim()
                                Dim email = BasDataTools.GetValueOrDefault(Of String)(rs, "email").Trim()
                                ' Names are padded to 50 characters so the e-mail column lines up.
                                writer.WriteLine(callsign.PadRight(10) & vbTab & name.PadRight(50) & vbTab & email)
                            End While
                        End Using
                    End Using
                End Using
            End Using

            Process.Start("notepad.exe", strFilePath)

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Reads a Cabrillo file into the caller's ClsStation and saves it with SubSaveLogtoLogger. The
    ''' keys match the header that WriteQSOToTextFile writes (MEMBER-NRO, CLASS-INFO). A QSO line
    ''' with fewer than nine fields throws on ColLineData(9), and through the catch nothing is
    ''' saved and the error is shown.
    ''' </summary>
    Public Sub SubReadCabrilloToLogger(ByVal ClsStation As ClsStation, ByVal strFilename As String)

        Dim i As Integer
        Dim strInputLine As String

        Cursor.Current = Cursors.WaitCursor

        Try


            Using sr As StreamReader = New StreamReader(strFilename)

                ' x refers to the caller's object, so the parsed log is left in the argument as
                ' well as saved.
                Dim x As ClsStation = ClsStation

                While sr.EndOfStream <> True
                    strInputLine = sr.ReadLine()
                    If Len(Trim(strInputLine)) > 0 Then

                        strInputLine = strInputLine.Replace("SOAPBOX:", "")
                        Dim words As String() = strInputLine.Split(New Char() {":"c})

                        ColLineData = Nothing
                        ColLineData = New Collection

                        Dim key As String = Trim(UCase(words(0)))

                        ' Normalisaatio: Kategoriat ja osoitteet
                        If key.Contains("ADDRESS") Then key = "ADDRESS"
                        ' Narrower than SubReadCabrillo: "CATEGORY" alone is not mapped, so it is
                        ' ignored. "CATEGORY-POWER" and "MEMBER-NRO" are handled by their own
                        ' cases, and the last CLASS or CLASS-INFO header wins, with no SWL
                        ' mapping.
                        If key.Contains("CLASS") Then key = "CLASS"

                        Select Case key
                            Case "CONTEST"
                                x.lContest = "NAVAL"
                            Case "CALLSIGN"
                                x.lCallsign = Trim(words(1))

                            Case "CATEGORY-OPERATOR"
                                x.lOperator = Trim(words(1))

                            Case "CATEGORY-BAND"
                                x.lBand = Trim(words(1))

                            Case "MEMBER-NRO"
                                x.lReference = Trim(words(1))

                            Case "CATEGORY-MODE"
                                x.lMode = Trim(words(1))

                            Case "CATEGORY-POWER", "POWER"
                                x.lPower = If(Trim(words(1)), "")

                            Case "CLASS"
                                x.lClass = If(Trim(words(1)), "")

                            Case "CATEGORY-ASSISTED", "ASSISTED"
                                x.lAssisted = Trim(words(1))

                            Case "DUPLICATES"
                                x.lDuplicates = Trim(words(1))

                            Case "OPERATORS"
                                x.lOperators = Trim(words(1))

                            Case "NAME"
                                x.lName = Trim(words(1))

                            Case "ADDRESS"
                                ' Address lines are joined with CrLf here, so the TrimEnd after
                                ' the loop leaves a trailing line break. Only commas inside a line
                                ' are turned into line breaks.
                                x.lAddress = x.lAddress & Trim(words(1)) & vbCrLf

                            Case "EMAIL", "E-MAIL"
                                x.lEmail = Trim(words(1))

                            Case "QSO"

                                words(1) = Regex.Replace(words(1).Replace(vbTab, " "), "\s+", " ").Trim()
                                Dim strDataline As String() = Trim(words(1)).Split(New Char() {" "c})
                                Dim intLastField As Integer = UBound(strDataline)


                                ' --- Lokituen käsittely ---
                                ' Korjataan vakiorivit (10 kenttää) ja avausriveissä ylimääräiset sarakkeet

                                If intLastField >= 10 Then
                                    ' The points-column removal runs for every log here, not just
                                    ' class "D" as in SubReadCabrillo.
                                    Dim cols = strDataline.ToList()


                                    If cols.Count > 5 AndAlso (cols(5) = "1" OrElse cols(5) = "10") Then
                                        cols.RemoveAt(5)
                                        strDataline = cols.ToArray()
                                    End If

                                    If cols.Count > 6 AndAlso (cols(6) = "1" OrElse cols(6) = "10") Then
                                        cols.RemoveAt(6)
                                        strDataline = cols.ToArray()
                                    End If
                                End If

                                For i = 0 To UBound(strDataline)
                                    If Trim(strDataline(i)) <> "" Then
                                        If ColLineData.Count() < 11 Then
                                            ColLineData.Add(Trim(strDataline(i)))
                                        End If
                                    End If
                                Next i

                                ' Unlike SubReadCabrillo, no placeholder is added and no format
                                ' check runs.
                                x.Add(x.Count + 1)
                                x(x.Count).BandX(ColLineData(1))
                                x(x.Count).ModeX(ColLineData(2))
                                x(x.Count).qWdate = ColLineData(3)
                                x(x.Count).qUtc = ColLineData(4)
                                x(x.Count).qDate = ConDate(ColLineData(3), ColLineData(4))
                                x(x.Count).qStation = ColLineData(5)
                                ' The log key is taken from the station token, so every QSO is
                                ' keyed to the station column of its own line.
                                x(x.Count).qLogKey = ColLineData(5)
                                x(x.Count).qSnd = ColLineData(6)
                                x(x.Count).qMessageOut = ColLineData(7)
                                x(x.Count).qCallsign = ColLineData(8)
                                x(x.Count).qRvd = ColLineData(9)

                                ' With nine tokens the received exchange stays unset instead of
                                ' failing.
                                If ColLineData.Count > 9 Then
                                    x(x.Count).qMessageIn = ColLineData(10)
                                End If

                        End Select

                    End If

                End While

                x.lAddress = x.lAddress.TrimEnd(","c, " "c)
                x.lAddress = x.lAddress.Replace(",", Environment.NewLine)
                x = Nothing
                sr.Close()
            End Using

            ClsStation.lFilename = strFilename
            ' Saves through SubSaveLogtoLogger. File problems are shown to the user, not moved to
            ' another folder.
            ClsStation.SubSaveLogtoLogger()

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            MsgBox(ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Works like SubReadAdif but takes a full path and fills a new local ClsStation. It also sets
    ''' qLogKey and cleans received exchanges the same way as sent ones. It saves with
    ''' SubSaveLogtoLogger without the station and sent-exchange checks, and it does not set
    ''' lFilename.
    ''' </summary>
    Public Sub SubReadAdifToLogger(ByVal strFilename As String)

        Dim myRegEx As New Regex("<(.+?):(\d+)>([^<]+)")
        Dim QsoActive As Boolean = False

        Dim strStationCall As String = ""
        Dim strLogReference As String = ""
        Dim blnNoSentExchange As Boolean = True

        Cursor.Current = Cursors.WaitCursor

        Try

            Dim logStation As New ClsStation
            Using tr As New StreamReader(strFilename)
                Dim strLine As String
                Dim x As ClsStation = logStation


                While Not tr.EndOfStream

                    strLine = UCase(tr.ReadLine())
                    Dim line As String = strLine
                    If strLine.EndsWith("<EOR>") Then
                        Dim fieldMatch = myRegEx.Match(line)

                        If Not QsoActive Then
                            ' Qso found, add new row!
                            x.Add(x.Count + 1)
                            QsoActive = True
                        End If

                        While (fieldMatch.Success)
                            Dim fieldName As String = fieldMatch.Groups(1).Value
                            Dim length As Integer = Integer.Parse(fieldMatch.Groups(2).Value)

                            Dim dataFromLine As String = fieldMatch.Groups(3).Value.Substring(0, length)

                            Select Case UCase(fieldName)
                                Case "STATION_CALLSIGN"
                                    strStationCall = dataFromLine
                                    x(x.Count).qStation = dataFromLine
                                    ' Each QSO's log key is the STATION_CALLSIGN of its record.
                                    x(x.Count).qLogKey = dataFromLine

                                Case "CALL"
                                    x(x.Count).qCallsign = dataFromLine

                                Case "QSO_DATE"
                                    x(x.Count).qWdate = dataFromLine

                                Case "TIME_ON"
                                    x(x.Count).qUtc = dataFromLine

                                    ' Parse date and time
                                    x(x.Count).qDate = ConDateADIF(x(x.Count).qWdate, x(x.Count).qUtc)

                                Case "RST_SENT"
                                    x(x.Count).qSnd = dataFromLine

                                Case "RST_RCVD"
                                    x(x.Count).qRvd = dataFromLine

                                Case "BAND"
                                    x(x.Count).BandX(dataFromLine.Substring(0, dataFromLine.Length - 1))

                                Case "MODE"
                                    x(x.Count).ModeX(dataFromLine)

                                Case "STX_STRING", "STX"
                                    If dataFromLine.StartsWith("NN") Then
                                        dataFromLine = dataFromLine.Substring(2)
                                    End If

                                    x(x.Count).qMessageOut = dataFromLine.Replace(" ", "").ToUpper()
                                    If FcnMemberMessage(dataFromLine) And strLogReference = "" Then strLogReference = dataFromLine
                                    blnNoSentExchange = False

                                Case "SRX_STRING", "SRX"
                                    If dataFromLine.StartsWith("NN") Then
                                        dataFromLine = dataFromLine.Substring(2)
                                    End If
                                    ' The received exchange is cleaned like the sent one: "NN XY
                                    ' 12" becomes "XY12".
                                    x(x.Count).qMessageIn = dataFromLine.Replace(" ", "").ToUpper()
                            End Select

                            ' Get next match
                            line = line.Substring(fieldMatch.Index + fieldMatch.Length)
                            fieldMatch = myRegEx.Match(line)
                        End While

                        ' New line -> RESET
                        QsoActive = False

                    ElseIf myRegEx.IsMatch(strLine) Then

                        If Not QsoActive Then
                            ' Qso found, add new row!
                            x.Add(x.Count + 1)
                            QsoActive = True
                        End If

                        Dim fieldMatch = myRegEx.Match(strLine)

                        Dim fieldName As String = fieldMatch.Groups(1).Value

                        Dim length As Integer = Integer.Parse(fieldMatch.Groups(2).Value)
                        Dim dataFromLine As String = fieldMatch.Groups(3).Value.Substring(0, length)

                        Select Case UCase(fieldName)
                            Case "STATION_CALLSIGN"
                                strStationCall = dataFromLine
                                x(x.Count).qStation = dataFromLine
                                x(x.Count).qLogKey = dataFromLine

                            Case "CALL"
                                x(x.Count).qCallsign = dataFromLine

                            Case "QSO_DATE"
                                x(x.Count).qWdate = dataFromLine

                            Case "TIME_ON"
                                x(x.Count).qUtc = dataFromLine

                                ' Parse date and time
                                x(x.Count).qDate = ConDateADIF(x(x.Count).qWdate, x(x.Count).qUtc)

                            Case "RST_SENT"
                                x(x.Count).qSnd = dataFromLine

                            Case "RST_RCVD"
                                x(x.Count).qRvd = dataFromLine

                            Case "BAND"
                                x(x.Count).BandX(dataFromLine.Substring(0, dataFromLine.Length - 1))

                            Case "MODE"
                                x(x.Count).ModeX(dataFromLine)

                            Case "STX_STRING", "STX"
                                If dataFromLine.StartsWith("NN") Then
                                    dataFromLine = dataFromLine.Substring(2)
                                End If

                                x(x.Count).qMessageOut = dataFromLine.Replace(" ", "").ToUpper()
                                If FcnMemberMessage(dataFromLine) And strLogReference = "" Then strLogReference = dataFromLine
                                blnNoSentExchange = False
                            Case "SRX_STRING", "SRX"
                                If dataFromLine.StartsWith("NN") Then
                                    dataFromLine = dataFromLine.Substring(2)
                                End If

                                x(x.Count).qMessageIn = dataFromLine.Replace(" ", "").ToUpper()
                        End Select
                    End If
                End While
                QsoActive = False

                x = Nothing

            End Using
            ' The last STATION_CALLSIGN read becomes the log callsign, and the first member-style
            ' sent exchange becomes the reference.
            logStation.lCallsign = strStationCall
            logStation.lReference = strLogReference
            logStation.SubSaveLogtoLogger()


        Catch ex As Exception
            MsgBox(ex.Message)
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)

        Finally
            Cursor.Current = Cursors.Default

        End Try

    End Sub
    Public Sub SubCopyEmailsToClipboard(ByVal source As SourceType)
        Dim allEmails As New StringBuilder()
        Dim count As Integer = 0

        ' Determine data source & SQL
        Dim strSql As String = ""
        Dim connStr As String = ""

        ' Access joins text with "&", SQL Server with "+", so each source has its own query.
        If source = SourceType.Access Then
            connStr = BasDataTools.strConnectCommand
            strSql = "SELECT lCallsign & ' ' & lName AS FullName, lEmail FROM Logs WHERE lEmail IS NOT NULL AND lEmail <> ''"
        Else
            connStr = BasDataTools.connectionStringSQL
            strSql = "SELECT Callsign + ' ' + Name AS FullName, email FROM stationemails WHERE email IS NOT NULL AND email <> ''"
        End If

        Try
            Using conn As IDbConnection = BasDataTools.CreateConnection(connStr)
                conn.Open()
                Using cmd As IDbCommand = conn.CreateCommand()
                    cmd.CommandText = strSql

                    Using rs As IDataReader = cmd.ExecuteReader()
                        ' Duplicates are detected on the lower-cased address, so the first name
                        ' seen for an address is kept.
                        Dim uniqueEmails As New HashSet(Of String) ' prevent duplicates

                        While rs.Read()
                            Try
                                Dim name As String = rs.GetValue(0).ToString().Trim()
                                Dim email As String = rs.GetValue(1).ToString().Trim()

                                If Not uniqueEmails.Contains(email.ToLower()) Then
                                    ' The MailAddress constructor throws on malformed addresses.
                                    ' The inner catch skips that row, and the address is not
                                    ' recorded as seen.
                                    Dim mailTo As New System.Net.Mail.MailAddress(email, name)
                                    If allEmails.Length > 0 Then allEmails.Append("; ")
                                    ' Entries are joined with "; " in display-name form, ready to
                                    ' paste into a recipient field.
                                    allEmails.Append(mailTo.ToString())
                                    uniqueEmails.Add(email.ToLower())
                                    count += 1
                                End If

                            Catch
                                ' Skip invalid entries silently
                            End Try
                        End While
                    End Using
                End Using
            End Using

            If allEmails.Length > 0 Then
                Clipboard.SetText(allEmails.ToString())

                Dim msg As String =
                    $"All {count} unique e-mail addresses copied to clipboard." & vbCrLf & vbCrLf &
                    "INSTRUCTIONS:" & vbCrLf &
                    "To protect privacy, please use the BCC (Blind Carbon Copy) field when sending emails to multiple recipients."

                MessageBox.Show(msg, "Ready", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("No email addresses found.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            LogError(Err, "Error in SubCopyEmailsToClipboard: " & ex.Message)
            MessageBox.Show("Error in copying emails: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Enum SourceType
        ''' <summary>
        ''' Access uses the local connection string strConnectCommand; SqlServer uses
        ''' connectionStringSQL.
        ''' </summary>
        Access = 0
        SqlServer = 1
    End Enum

    Public Sub SubUpdateMembersFromServer()

        Cursor.Current = Cursors.WaitCursor

        Try
            ' A local variable, separate from the module field of the same name, which has type
            ' ClsMember.
            Dim ClsMembers As New ClsMembers
            ClsMembers.SubReadMembers()
            ' The success message appears only when SubReadMembers returns without throwing.
            ' Errors are logged and no message is shown.
            MsgBox("Memberlist updated successfull!" & vbLf, vbInformation, "Update")

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    Public Sub SendMailfromELog(ByVal strEmail As String, ByVal strCallsign As String)
        Dim EmbeddedMail As New System.Net.Mail.MailMessage         'Define new mailMessage
        Dim SmtpMail As New System.Net.Mail.SmtpClient              'Define new smtpClient
        Dim Result As String = ""

        EmbeddedMail.From = New System.Net.Mail.MailAddress("noreply@navallogger.example") 'Set from adress
        ' A malformed address throws here, before the Try, so that error goes to the caller, while
        ' send failures below are only logged.
        EmbeddedMail.To.Add(strEmail)
        EmbeddedMail.Subject = "Contest E-Log file received from " & strCallsign
        EmbeddedMail.IsBodyHtml = True                         'Set body to HTML allowing for bold text, links etc
        EmbeddedMail.Body = "We have received your Naval Contest E-Log file" & "<br><br>" & "73 de International Naval Contest Team"
        EmbeddedMail.BodyEncoding = System.Text.Encoding.UTF8    'Set the encode so ÅöÄë etc work

        SmtpMail.Host = SmtpServer                               'SMTP server address
        SmtpMail.Port = SmtpPort
        SmtpMail.EnableSsl = True
        ' The SMTP login is FromMail with SmtpPWD, from SubReadContestParameters, while the From
        ' address set above is separate.
        SmtpMail.Credentials = New System.Net.NetworkCredential(FromMail, SmtpPWD)
        Try
            SmtpMail.Send(EmbeddedMail)        'Send object to smtp object
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & methodName & ": " & ex.Message)
        End Try


    End Sub

    Public Function IsItValidEmailAddress(ByVal EmailAddress As String) As Boolean

        Dim Rgx As New System.Text.RegularExpressions.Regex("^[^\s@]+@[^\s@]+\.[^\s@]+$")
        Return Rgx.IsMatch(EmailAddress)

    End Function

    ''' <summary>
    ''' Rebuilds Multiplayers from every Qsos row. Each side whose exchange is member-style adds its
    ''' callsign and exchange, and the result is the size of the set. Errors return 0 without
    ''' logging and leave the set empty or partly filled.
    ''' </summary>
    Public Function FcnCountSWLMultiplayers() As Long
        ' Tyhjennetään jäsenlista
        Multiplayers.Clear()

        Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        Dim rs As IDataReader
        conn.Open()

        Dim sql As String = "SELECT qCallsign1, qMsg1, qCallsign2, qMsg2 FROM Qsos"

        Try
            rs = BasDataTools.ExecuteReader(sql, conn)
            While rs.Read()
                ' Lisätään kutsutunnus ja naval-tunnus jäsenlistaan
                Dim msg1 As String = BasDataTools.GetValueOrDefault(Of String)(rs, "qMsg1")
                Dim msg2 As String = BasDataTools.GetValueOrDefault(Of String)(rs, "qMsg2")
                ' The two sides are tested on their own, so one row can add two entries.
                If FcnMemberMessage(msg1) Then
                    Dim member As New clsMultiplayers() With {
                    .Callsign = BasDataTools.GetValueOrDefault(Of String)(rs, "qCallsign1"),
                    .Navalid = msg1
                }
                    Multiplayers.Add(member)
                End If

                If FcnMemberMessage(msg2) Then
                    Dim member As New clsMultiplayers() With {
                    .Callsign = BasDataTools.GetValueOrDefault(Of String)(rs, "qCallsign2"),
                    .Navalid = msg2
                }
                    Multiplayers.Add(member)
                End If
            End While

            rs.Close()

            ' Palautetaan jäsenten lukumäärä
            Return Multiplayers.Count

        Catch
            Return 0

        Finally
            conn.Close()
        End Try
    End Function


    Public Function FcnCountSWLMultiplayersFromBELSATRO(ByVal strSWLcall As String) As Long
        ' Tyhjennetään jäsenlista
        Multiplayers.Clear()

        Dim conn As IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
        Dim rs As IDataReader
        conn.Open()

        ' Restricted to one log, pairing the received exchange with the worked callsign and the
        ' sent exchange with the station.
        Dim sql As String = "SELECT qCallsign, qMessageIn, qStation, qMessageOut FROM Qsos where qLogKey='" & Replace(strSWLcall, "'", "''") & "'"

        Try
            rs = BasDataTools.ExecuteReader(sql, conn)
            While rs.Read()
                ' Lisätään kutsutunnus ja naval-tunnus jäsenlistaan
                Dim msg1 As String = BasDataTools.GetValueOrDefault(Of String)(rs, "qMessageIn")
                Dim msg2 As String = BasDataTools.GetValueOrDefault(Of String)(rs, "qMessageOut")
                ' For example, a row whose received exchange is "XY12" from call A and whose sent
                ' exchange is a plain serial adds A only.
                If FcnMemberMessage(msg1) Then
                    Dim member As New clsMultiplayers() With {
                    .Callsign = BasDataTools.GetValueOrDefault(Of String)(rs, "qCallsign"),
                    .Navalid = msg1
                }
                    Multiplayers.Add(member)
                End If

                If FcnMemberMessage(msg2) Then
                    Dim member As New clsMultiplayers() With {
                    .Callsign = BasDataTools.GetValueOrDefault(Of String)(rs, "qStation"),
                    .Navalid = msg2
                }
                    Multiplayers.Add(member)
                End If
            End While

            rs.Close()

            ' Palautetaan jäsenten lukumäärä
            Return Multiplayers.Count

        Catch
            Return 0

        Finally
            conn.Close()
        End Try
    End Function

    Public Function FcnDiffStations() As Long
        Using conn As IDbConnection = CreateConnection(BasDataTools.strConnectCommand)
            Using cmd As IDbCommand = conn.CreateCommand()
                ' UNION without ALL removes duplicates, so a callsign seen both as station and as
                ' worked call counts once, and the own station is included. For example, station S
                ' working A and B gives 3.
                cmd.CommandText = "SELECT COUNT(*) FROM (SELECT qstation FROM qsos UNION SELECT qcallsign FROM qsos) AS t"

                Try
                    conn.Open()
                    Dim result = cmd.ExecuteScalar()
                    Return If(result IsNot DBNull.Value AndAlso result IsNot Nothing,
                              Convert.ToInt64(result),
                              0)

                Catch ex As Exception
                    Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                    LogError(Err, "Error in method " & methodName & ": " & ex.Message)
                    Return 0
                End Try
            End Using
        End Using
    End Function


End Module

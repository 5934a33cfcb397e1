Imports System.Data.OleDb
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Holds one contest log's header fields and its QSO entries, and writes them to a database. QSOs
''' are created through Add and kept in a one-based Collection, and each save method walks them with
''' For a = 1 To Count through the default Item property, so fields and QSOs must be filled before a
''' save is called. SubSaveLog and SubSaveLogSWL replace the callsign's rows in logs and qsos inside
''' a transaction; SubSaveLog then scores the saved QSOs and derives the class. SubSaveLogToServer
''' and SubSaveLogToServerSWL do the same replace on ELogs and EQsos through a second connection
''' string without a transaction, and the two logger methods only append QSO rows. Most string
''' values travel as command parameters built by Par, while numbers and the local QSO date are
''' written into the SQL text.
''' </summary>
Public Class ClsStation
    Public Key As Integer
    Public Id As Long
    Public lContest As String = ""
    Public lCallsign As String = ""
    Public lBand As String = ""
    Public lMode As String = ""
    Public lPower As String = ""
    Public lAssisted As String = ""
    Public lOperators As String = ""
    Public lDuplicates As String = ""
    Public lName As String = ""
    Public lAddress As String = ""
    Public lFilename As String = ""
    ''' <summary>
    ''' Not read by the save methods; each Logs or ELogs insert writes Count, the number of QSOs
    ''' held, into lQsos instead.
    ''' </summary>
    Public lQSos As Long
    ''' <summary>
    ''' Inserted as set. SubSaveLog then overwrites lMultiplayers and lPoints in the database with
    ''' computed values, but leaves this field and lPoints unchanged.
    ''' </summary>
    Public lMultiplayers As Long
    Public lPoints As Long
    ''' <summary>
    ''' Not read here; each log insert writes a literal 0 to lHandAdded.
    ''' </summary>
    Public lHandAdded As Boolean
    Public lOperator As String = ""
    ''' <summary>
    ''' Class letter. SubSaveLog runs its scoring branch only when this is not "D" and may replace
    ''' it with A, B, C, E or F; SubSaveLogSWL sets it to "D" before inserting.
    ''' </summary>
    Public lClass As String = ""
    Public lOpBand As String = ""
    Public lOpMode As String = ""
    Public lMember As String = ""
    ''' <summary>
    ''' lEl, l1points, l10points and lCheckLog are written into the log row as their digits, exactly
    ''' as the caller set them.
    ''' </summary>
    Public lEl As Integer
    Public l1points, l10points As Integer
    Public lReference As String = ""
    Public lCheckLog As Integer
    Public Property lEmail As String
        Get
            Return _lEmail
        End Get
        Set(value As String)
            If IsValidEmail(value) Then
                _lEmail = value
            Else
                _lEmail = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Backing field; stays "" until an address passing the pattern check is assigned.
    ''' </summary>
    Private _lEmail As String = ""

    Private Function IsValidEmail(email As String) As Boolean
        Dim regex As New Regex("^[^\s@]+@[^\s@]+\.[^\s@]+$")
        Return regex.IsMatch(email)
    End Function

    ''' <summary>
    ''' Adds value to the command as its next parameter and returns the parameter's name, which
    ''' takes the value's place in the SQL text. Nothing goes in as "", as the quoted text had it.
    ''' </summary>
    Private Shared Function Par(ByVal command As IDbCommand, ByVal value As Object) As String
        Dim parameter As IDbDataParameter = command.CreateParameter()
        ' Names run @p0, @p1 and so on from the current count, so a reused command needs
        ' Parameters.Clear before its next statement or old values stay bound and the numbering
        ' continues. Each SQL string is built left to right in the same order the parameters are
        ' added, so placeholders and values line up even where the provider binds by position
        ' rather than by name.
        parameter.ParameterName = "@p" & command.Parameters.Count
        ' Only Nothing is replaced; numbers, dates and other values keep their own type.
        parameter.Value = If(value, "")
        command.Parameters.Add(parameter)
        Return parameter.ParameterName
    End Function

    ''' <summary>
    ''' A VB Collection indexed from 1. Add, Item, Count and RemoveAll are the only members that
    ''' touch it, and every save loop runs from 1 to Count.
    ''' </summary>
    Private mCol As Collection = New Collection
    ''' <summary>
    ''' Creates the QSO, stores the key on it and appends it at the end. The key is not passed to
    ''' Collection.Add, so Item finds entries by position, not by this key; the caller fills the
    ''' returned object's other fields.
    ''' </summary>
    Public Function Add(ByVal Key As Long) As ClsQso
        Dim objNewMember As ClsQso
        objNewMember = New ClsQso
        ' set the properties passed into the method
        objNewMember.Key = Key
        mCol.Add(objNewMember)
        Add = objNewMember
        objNewMember = Nothing
    End Function
    ''' <summary>
    ''' Default property, so Me(a) in the save methods reads mCol.Item(a) by 1-based position; a
    ''' position outside 1..Count makes the Collection throw.
    ''' </summary>
    Default Public Property Item(ByVal vntIndexKey As Object) As ClsQso
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
        Set(value As ClsQso)
        End Set
    End Property
    ''' <summary>
    ''' Returns the number of QSOs held. Typed Object, it is concatenated into SQL as the integer's
    ''' text and bounds every save loop.
    ''' </summary>
    Public Property Count As Object
        Get
            Count = mCol.Count()
        End Get
        Set(value As Object)
        End Set
    End Property
    ''' <summary>
    ''' Drops the whole list by replacing the Collection, so the next Add starts again at position
    ''' 1.
    ''' </summary>
    Public Sub RemoveAll()
        mCol = Nothing
        mCol = New Collection
    End Sub

    ''' <summary>
    ''' Saves the log and its QSOs to the local database, then scores them and sets the class.
    ''' Inside the transaction it deletes this callsign's old rows, inserts the log row and inserts
    ''' each QSO; after the commit it writes totals, the duplicate list and the derived class, then
    ''' moves the input file to the read folder. On any exception the file goes to the failed folder
    ''' and every row for this callsign is deleted.
    ''' </summary>
    Public Sub SubSaveLog()
        ' The wait cursor is set before the try; the Finally restores it on every path.
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim a As Integer, strSql As String = "", aDupes As Integer = 0
        Dim database As IDbConnection = Nothing
        Try
            ' The e-mail record is written before the connection opens and is not part of the
            ' transaction or of the cleanup deletes in the catch.
            Dim stationEmail As New ClsStationEMail
            stationEmail.callsign = lCallsign
            stationEmail.name = lName
            ' lEmail already holds "" if the assigned address failed the pattern check.
            stationEmail.email = lEmail
            stationEmail.SubSaveEmail()
            stationEmail = Nothing

            ' strConnectCommand is the local connection string; the cleanup in the catch opens a
            ' second connection with it.
            database = BasDataTools.CreateConnection(strConnectCommand)
            database.Open()

            Dim command0 As IDbCommand = database.CreateCommand()
            ' The command is bound to this transaction so the deletes and inserts below run inside
            ' it until the Commit.
            Dim transaction As IDbTransaction = database.BeginTransaction()
            command0.Transaction = transaction

            ' Trailing commas are removed here and outer spaces by Trim at insert time: "Main St
            ' 1, Town,," becomes "Main St 1, Town". Only commas at the very end go, so "Town, "
            ' keeps its comma and is stored as "Town,".
            lAddress = lAddress.TrimEnd(","c)

            ' Deleting the callsign's existing log and QSO rows first makes a re-save replace
            ' rather than add; qsos rows belong to the log through qLogKey holding the callsign.
            command0.CommandText = "delete from logs where lCallsign=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            command0.CommandText = "delete from qsos where qLogKey=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            ' The 26 column names here and the 26 values appended below must stay in the same
            ' order; text fields go in as parameters and numeric fields as inline digits.
            strSql = "insert into Logs (" & _
            "lContest," & _
            "lCallsign," & _
            "lOperator," & _
            "lBand," & _
            "lMode," & _
            "lPower," & _
            "lClass," & _
            "lAssisted," & _
            "lOperators," & _
            "lDuplicates," & _
            "lName," & _
            "lAddress," & _
            "lEmail," & _
            "lFilename," & _
            "lQsos," & _
            "lHandAdded," & _
            "lEl," & _
            "lMultiplayers," & _
            "lPoints," & _
            "lOpBand," & _
            "lOpMode," & _
            "lMember," & _
            "l1points," & _
            "l10points," & _
            "lReference," & _
            "lCheckLog" & _
            ") Values ("

            strSql = strSql & Par(command0, lContest) & ","
            strSql = strSql & Par(command0, lCallsign) & ","
            strSql = strSql & Par(command0, lOperator) & ","
            strSql = strSql & Par(command0, lBand) & ","
            strSql = strSql & Par(command0, lMode) & ","
            strSql = strSql & Par(command0, lPower) & ","
            strSql = strSql & Par(command0, lClass) & ","
            strSql = strSql & Par(command0, lAssisted) & ","
            strSql = strSql & Par(command0, lOperators) & ","
            strSql = strSql & Par(command0, lDuplicates) & ","
            strSql = strSql & Par(command0, lName) & ","
            strSql = strSql & Par(command0, Trim(lAddress)) & ","
            strSql = strSql & Par(command0, lEmail) & ","
            strSql = strSql & Par(command0, lFilename) & ","
            ' Two values on one line: Count fills lQsos and the literal 0 fills lHandAdded.
            strSql = strSql & Count & ",0,"
            strSql = strSql & lEl & ","
            strSql = strSql & lMultiplayers & ","
            strSql = strSql & lPoints & ","
            strSql = strSql & Par(command0, lOpBand) & ","
            strSql = strSql & Par(command0, lOpMode) & ","
            strSql = strSql & Par(command0, lMember) & ","
            strSql = strSql & l1points & ","
            strSql = strSql & l10points & ","
            strSql = strSql & Par(command0, lReference) & ","
            strSql = strSql & lCheckLog & ")"

            command0.CommandText = strSql
            command0.ExecuteNonQuery()

            ' The QSO date stays VB's text of it, as Jet reads a time alone (no date) as its day zero.
            For a = 1 To Count

                ' Each QSO has its own try, so a throwing insert is answered by the catch writing
                ' the same QSO again as a duplicate row instead of ending the save.
                Try

                    command0.Parameters.Clear()
                    strSql = "insert into Qsos (" & _
            "qWdate," & _
            "qUtc," & _
            "qDate," & _
            "qStation," & _
            "qMode," & _
            "qCallsign," & _
            "qMessageIn," & _
            "qMessageOut," & _
            "qRVD," & _
            "qSND," & _
            "qBand," & _
            "qDupe," & _
            "qPoint," & _
            "qConf," & _
            "qInf," & _
            "qLogKey) Values ("

                    ' Values follow the column order; qDate is the one value placed straight into
                    ' the SQL between single quotes rather than through Par.
                    strSql = strSql & Par(command0, Me(a).qWdate) & "," & Par(command0, Me(a).qUtc) & ",'" & Me(a).qDate & "'," & Par(command0, Me(a).qStation) & "," & _
                        Par(command0, Me(a).qMode) & ","
                    ' Messages are stored upper-cased here; the fallback insert in the catch
                    ' stores them as given.
                    strSql = strSql & Par(command0, Me(a).qCallsign) & "," & Par(command0, UCase(Me(a).qMessageIn)) & "," & Par(command0, UCase(Me(a).qMessageOut)) & ","
                    strSql = strSql & Par(command0, Me(a).qRvd) & "," & Par(command0, Me(a).qSnd) & "," & Par(command0, Me(a).qBand) & ","
                    ' qDupe, QPoint and QConf are written as numeric text, and qLogKey is this
                    ' log's callsign, which ties the row to the deletes and score queries.
                    strSql = strSql & Me(a).qDupe & "," & Me(a).QPoint & "," & Me(a).QConf & "," & Par(command0, Me(a).QInf) & "," & Par(command0, lCallsign) & ")"

                    command0.CommandText = strSql
                    command0.ExecuteNonQuery()

                Catch ex As Exception
                    ' aDupes counts fallbacks across the whole loop, so the first failing QSO gets
                    ' qDupe 1, the next 2, and so on; each such row has 0 points, qConf 0 and qInf
                    ' 'Dupe'. If this insert also throws, the exception leaves the loop and
                    ' reaches the outer catch, which undoes the save.
                    aDupes += 1
                    command0.Parameters.Clear()
                    strSql = "insert into Qsos (" & _
            "qWdate," & _
            "qUtc," & _
            "qDate," & _
            "qStation," & _
            "qMode," & _
            "qCallsign," & _
            "qMessageIn," & _
            "qMessageOut," & _
            "qRVD," & _
            "qSND," & _
            "qBand," & _
            "qDupe," & _
            "qPoint," & _
            "qConf," & _
            "qInf," & _
            "qLogKey) Values ("

                    strSql = strSql & Par(command0, Me(a).qWdate) & "," & Par(command0, Me(a).qUtc) & ",'" & Me(a).qDate & "'," & Par(command0, Me(a).qStation) & "," & _
                        Par(command0, Me(a).qMode) & ","
                    strSql = strSql & Par(command0, Me(a).qCallsign) & "," & Par(command0, Me(a).qMessageIn) & "," & Par(command0, Me(a).qMessageOut) & ","
                    strSql = strSql & Par(command0, Me(a).qRvd) & "," & Par(command0, Me(a).qSnd) & "," & Par(command0, Me(a).qBand) & ","
                    strSql = strSql & aDupes & ",0,0,'Dupe'," & Par(command0, lCallsign) & ")"

                    command0.CommandText = strSql
                    command0.ExecuteNonQuery()
                End Try
            Next

            ' Commits the deletes, the log row and the QSO rows together. The queries and updates
            ' after this point run after the commit, so if one of them throws, the outer catch
            ' deletes the committed rows by callsign.
            transaction.Commit()


            command0.Parameters.Clear()
            ' Sum of this log's QSO points. With no rows Sum yields NULL; VB concatenation turns
            ' DBNull into "", which Val reads as 0.
            command0.CommandText = "Select Sum(qpoint) from qsos where qLogkey=" & Par(command0, lCallsign)
            Dim intPoints As Integer = Val(command0.ExecuteScalar() & "")
            Dim intMultipliers As Integer
            ' Multipliers are the distinct worked callsigns among this log's QSOs scored exactly
            ' 10: 10-point rows for X, Y and X again give 2, and QSOs with other points add none.
            ' A class D log takes its count from FcnMultiPlayersSWL instead.
            If lClass <> "D" Then
                command0.Parameters.Clear()
                command0.CommandText = "Select Count(*) FROM (Select DISTINCT qCallsign FROM Qsos WHERE qPoint = 10 And qLogkey = " & Par(command0, lCallsign) & ")"
                intMultipliers = command0.ExecuteScalar()
            Else
                intMultipliers = FcnMultiPlayersSWL(lCallsign)
            End If

            Dim strBuilder As New StringBuilder()
            command0.Parameters.Clear()
            ' Selects every row with qDupe above 0, which includes each fallback row from the
            ' catch, and joins callsign and UTC pairs in Id order, e.g. "X1 1204 Y2 1310"; the
            ' trailing space is trimmed and the text goes to lDuplicates.
            command0.CommandText = "Select qCallsign,qUtc from Qsos Where qDupe>0 and qLogkey=" & Par(command0, lCallsign) & " order by Id"
            Dim reader As IDataReader = command0.ExecuteReader()
            Dim strCallsign, strUtc As String
            Do While reader.Read()
                strCallsign = BasDataTools.GetValueOrDefault(Of String)(reader, "qCallsign")
                strUtc = BasDataTools.GetValueOrDefault(Of String)(reader, "qUtc")
                strBuilder.Append(strCallsign & " " & strUtc & " ")
            Loop
            reader.Close()
            Dim mDupe As String = strBuilder.ToString.Trim
            ' Points times multipliers, with at least 1 multiplier so a log without 10-point QSOs
            ' still scores: 25 points and 0 multipliers give 25, and 25 points with 3 give 75.
            Dim ScoreTotal As Long = Math.Max(intMultipliers, 1) * intPoints

            command0.Parameters.Clear()
            ' Overwrites the values inserted earlier with the computed totals; lQsos is Count
            ' again, so fallback dupe rows are included in it.
            strSql = "UPDATE logs SET lMultiplayers=" & intMultipliers & ", " & "lPoints=" & intPoints & ", " & "lScoretotal=" & ScoreTotal & ", " & _
                  "lQsos=" & Count & ", " & "lDuplicates=" & Par(command0, mDupe) & " " & _
                  "WHERE lCallsign=" & Par(command0, lCallsign)
            command0.CommandText = strSql
            command0.ExecuteNonQuery()


            ' Band, member, mode and class are derived only for logs not of class D; a D log keeps
            ' its class and gets its member text set in memory only.
            If lClass <> "D" Then

                command0.Parameters.Clear()
                ' This count and the message lookup below select rows by qStation equal to the
                ' callsign, while the mode queries select by qLogKey. Exactly one distinct band
                ' gives Single Band; any other count, including 0 for no matching rows, gives All
                ' Band.
                command0.CommandText = "Select Count(*) FROM (Select DISTINCT qBand FROM Qsos Where qStation=" & Par(command0, lCallsign) & ")"
                Dim intBandCount As Integer = command0.ExecuteScalar()
                If intBandCount = 1 Then
                    lOpBand = "Single Band"
                Else
                    lOpBand = "All Band"

                End If

                Dim aOut As String = ""
                command0.Parameters.Clear()
                ' ExecuteScalar returns only the first grouped qMessageOut. QMes keeps it when it
                ' starts with a listed prefix and otherwise passes "", and FcnMemberMessage
                ' decides naval membership from that text.
                command0.CommandText = "Select qMessageOut from Qsos Where qStation=" & Par(command0, lCallsign) & " Group by qMessageOut"
                aOut = QMes(command0.ExecuteScalar() & "")
                If BasNavy.FcnMemberMessage(aOut) Then
                    lMember = "Naval Station"
                Else
                    lMember = "Non Naval Station"

                End If
                Dim bMultiOP As Boolean = False
                ' More than one space-separated item after trimming marks multi-op: "OP1 OP2"
                ' splits into two items, UBound 1, while a single word or an empty string gives
                ' UBound 0.
                Dim astr() As String = Trim(lOperators).Split(" "c)
                If UBound(astr) > 0 Then
                    bMultiOP = True

                End If
                ' The text MULTI-OP, in any letter case, also marks multi-op.
                If UCase(lOperators) = "MULTI-OP" Then
                    bMultiOP = True
                End If

                command0.Parameters.Clear()
                command0.CommandText = "Select Count(*) FROM (Select DISTINCT qMode FROM Qsos Where qLogkey=" & Par(command0, lCallsign) & ")"
                Dim intModeCount As Integer = command0.ExecuteScalar()
                ' More than one distinct mode gives Mixed; otherwise the single grouped mode is
                ' read, and no rows give "" because ExecuteScalar returns Nothing, which
                ' concatenates as empty.
                If intModeCount > 1 Then
                    lOpMode = "Mixed"
                Else
                    command0.Parameters.Clear()
                    command0.CommandText = "Select qMode from Qsos Where qLogkey=" & Par(command0, lCallsign) & " Group by qMode"
                    lOpMode = command0.ExecuteScalar() & ""
                End If

                ' Later lines win: a naval station gets A, B or C by mode, multi-op then sets E,
                ' non-naval then sets F over E, and a club call finally sets E over all. Example:
                ' naval, CW and multi-op goes B then E; non-naval multi-op ends as F unless
                ' IsClubCall holds. A naval log with a mode other than Mixed, CW or SSB and no
                ' multi-op keeps its previous lClass.
                If lMember = "Naval Station" And lOpMode = "Mixed" Then lClass = "A"
                If lMember = "Naval Station" And lOpMode = "CW" Then lClass = "B"
                If lMember = "Naval Station" And lOpMode = "SSB" Then lClass = "C"
                If bMultiOP Then lClass = "E"
                If lMember = "Non Naval Station" Then lClass = "F"

                If BasNavy.IsClubCall(lCallsign) Then lClass = "E"

                command0.Parameters.Clear()
                ' Writes the derived member, mode, band and class to the log row; the same values
                ' are also left in this object's fields.
                strSql = "Update logs set lMember=" & Par(command0, lMember) & ",lOpMode=" & Par(command0, lOpMode) & ",lOpBand=" & Par(command0, lOpBand) & ",lClass=" & Par(command0, lClass) & " where lCallsign=" & Par(command0, lCallsign)

                command0.CommandText = strSql
                command0.ExecuteNonQuery()

            Else
                lMember = "SWL Station"
            End If

            ' Reached only after a successful commit; the transaction is disposed before the
            ' connection closes.
            If transaction IsNot Nothing Then
                transaction.Dispose()
            End If

            If database IsNot Nothing Then
                database.Close()
            End If

            ' A filename of "E-Log" means there is no input file to move; any other file is moved
            ' to the read folder only after every database step above succeeded.
            If lFilename <> "E-Log" Then
                Call BasNavy.SubMoveFiletoReadedFolder(lFilename)
            End If

        Catch ex As Exception
            ' The running method's name tags the message written to the console and to the error
            ' log.
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            Call BasLogTools.LogError(Err, "Error in metod " & methodName & ": " & ex.Message)

            If lFilename <> "E-Log" Then
                Call BasNavy.SubMoveToFailedFolder(lFilename)
            End If

            ' Closing the connection rolls back its open transaction and frees its locks, so the
            ' deletes below can run.
            If database IsNot Nothing Then database.Close()
            ' A fresh connection without a transaction deletes every row for this callsign. After
            ' a failure before the commit the rollback has restored older rows, and after it the
            ' new rows are committed, so in both cases no logs or qsos row for the callsign is
            ' left. Using disposes the connection and command even if a delete throws.
            Using cleanup As IDbConnection = BasDataTools.CreateConnection(strConnectCommand), command1 As IDbCommand = cleanup.CreateCommand()
                cleanup.Open()
                command1.CommandText = "delete from logs where lCallsign=" & Par(command1, lCallsign)
                command1.ExecuteNonQuery()
                command1.Parameters.Clear()
                command1.CommandText = "delete from qsos where qLogKey=" & Par(command1, lCallsign)
                command1.ExecuteNonQuery()
            End Using

        Finally
            ' Runs after success, after the handled failure, and when the cleanup deletes
            ' themselves throw.
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try


    End Sub
    ''' <summary>
    ''' Saves an SWL log to the local database with the transactional steps of SubSaveLog: replace
    ''' the callsign's rows, insert the log row and each QSO with the same duplicate fallback,
    ''' commit, then move the file. It forces lMember to SWL Station and lClass to D before the
    ''' insert, takes QSO points from qPointx, and computes no totals, duplicate list or class
    ''' afterwards.
    ''' </summary>
    Public Sub SubSaveLogSWL()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim a As Integer
        Dim strSql As String
        Dim aDupes As Integer = 0
        Dim database As IDbConnection = Nothing
        Try
            Dim stationEmail As New ClsStationEMail
            stationEmail.callsign = lCallsign
            stationEmail.name = lName
            stationEmail.email = lEmail
            stationEmail.SubSaveEmail()
            stationEmail = Nothing

            ' Set before the insert so the log row is written as SWL Station and class D whatever
            ' the caller put in these fields.
            lMember = "SWL Station"
            lClass = "D"
            lAddress = lAddress.TrimEnd(","c)

            database = BasDataTools.CreateConnection(strConnectCommand)
            database.Open()

            Dim command0 As IDbCommand = database.CreateCommand()
            Dim transaction As IDbTransaction = database.BeginTransaction()
            command0.Transaction = transaction

            command0.CommandText = "delete from logs where lCallsign=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            command0.CommandText = "delete from qsos where qLogKey=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            strSql = "insert into Logs (" & _
                    "lContest," & _
                    "lCallsign," & _
                    "lOperator," & _
                    "lBand," & _
                    "lMode," & _
                    "lPower," & _
                    "lClass," & _
                    "lAssisted," & _
                    "lOperators," & _
                    "lDuplicates," & _
                    "lName," & _
                    "lAddress," & _
                    "lEmail," & _
                    "lFilename," & _
                    "lQsos," & _
                    "lHandAdded," & _
                    "lEl," & _
                    "lMultiplayers," & _
                    "lPoints," & _
                    "lOpBand," & _
                    "lOpMode," & _
                    "lMember," & _
                    "l1points," & _
                    "l10points," & _
                    "lReference," & _
                    "lCheckLog" & _
                    ") Values ("

            strSql = strSql & Par(command0, lContest) & ","
            strSql = strSql & Par(command0, lCallsign) & ","
            strSql = strSql & Par(command0, lOperator) & ","
            strSql = strSql & Par(command0, lBand) & ","
            strSql = strSql & Par(command0, lMode) & ","
            strSql = strSql & Par(command0, lPower) & ","
            strSql = strSql & Par(command0, lClass) & ","
            strSql = strSql & Par(command0, lAssisted) & ","
            strSql = strSql & Par(command0, lOperators) & ","
            strSql = strSql & Par(command0, lDuplicates) & ","
            strSql = strSql & Par(command0, lName) & ","
            strSql = strSql & Par(command0, Trim(lAddress)) & ","
            strSql = strSql & Par(command0, lEmail) & ","
            strSql = strSql & Par(command0, lFilename) & ","
            strSql = strSql & Count & ",0,"
            strSql = strSql & lEl & ","
            strSql = strSql & lMultiplayers & ","
            strSql = strSql & lPoints & ","
            strSql = strSql & Par(command0, lOpBand) & ","
            strSql = strSql & Par(command0, lOpMode) & ","
            strSql = strSql & Par(command0, lMember) & ","
            strSql = strSql & l1points & ","
            strSql = strSql & l10points & ","
            strSql = strSql & Par(command0, lReference) & ","
            strSql = strSql & lCheckLog & ")"

            command0.CommandText = strSql
            command0.ExecuteNonQuery()

            ' The QSO date stays VB's text of it, as Jet reads a time alone (no date) as its day zero.
            For a = 1 To Count

                Try

                    command0.Parameters.Clear()
                    strSql = "insert into Qsos (" & _
            "qWdate," & _
            "qUtc," & _
            "qDate," & _
            "qStation," & _
            "qMode," & _
            "qCallsign," & _
            "qMessageIn," & _
            "qMessageOut," & _
            "qRVD," & _
            "qSND," & _
            "qBand," & _
            "qDupe," & _
            "qPoint," & _
            "qConf," & _
            "qInf," & _
            "qLogKey) Values ("

                    strSql = strSql & Par(command0, Me(a).qWdate) & "," & Par(command0, Me(a).qUtc) & ",'" & Me(a).qDate & "'," & Par(command0, Me(a).qStation) & "," & _
                        Par(command0, Me(a).qMode) & ","
                    strSql = strSql & Par(command0, Me(a).qCallsign) & "," & Par(command0, UCase(Me(a).qMessageIn)) & "," & Par(command0, UCase(Me(a).qMessageOut)) & ","
                    strSql = strSql & Par(command0, Me(a).qRvd) & "," & Par(command0, Me(a).qSnd) & "," & Par(command0, Me(a).qBand) & ","
                    ' Points come from qPointx here, where SubSaveLog uses QPoint.
                    strSql = strSql & Me(a).qDupe & "," & Me(a).qPointx & "," & Me(a).QConf & "," & Par(command0, Me(a).QInf) & "," & Par(command0, lCallsign) & ")"

                    command0.CommandText = strSql
                    command0.ExecuteNonQuery()

                Catch ex As Exception
                    ' Same fallback as in SubSaveLog: qDupe numbered by aDupes, 0 points, qConf 0,
                    ' the 'Dupe' marker, and messages not upper-cased.
                    aDupes += 1
                    command0.Parameters.Clear()
                    strSql = "insert into Qsos (" & _
            "qWdate," & _
            "qUtc," & _
            "qDate," & _
            "qStation," & _
            "qMode," & _
            "qCallsign," & _
            "qMessageIn," & _
            "qMessageOut," & _
            "qRVD," & _
            "qSND," & _
            "qBand," & _
            "qDupe," & _
            "qPoint," & _
            "qConf," & _
            "qInf," & _
            "qLogKey) Values ("

                    strSql = strSql & Par(command0, Me(a).qWdate) & "," & Par(command0, Me(a).qUtc) & ",'" & Me(a).qDate & "'," & Par(command0, Me(a).qStation) & "," & _
                        Par(command0, Me(a).qMode) & ","
                    strSql = strSql & Par(command0, Me(a).qCallsign) & "," & Par(command0, Me(a).qMessageIn) & "," & Par(command0, Me(a).qMessageOut) & ","
                    strSql = strSql & Par(command0, Me(a).qRvd) & "," & Par(command0, Me(a).qSnd) & "," & Par(command0, Me(a).qBand) & ","
                    strSql = strSql & aDupes & ",0,0,'Dupe'," & Par(command0, lCallsign) & ")"

                    command0.CommandText = strSql
                    command0.ExecuteNonQuery()
                End Try
            Next

            ' The commit is the last database step; lDuplicates, lMultiplayers and lPoints keep
            ' the values inserted from the fields.
            transaction.Commit()

            If transaction IsNot Nothing Then
                transaction.Dispose()
            End If

            If database IsNot Nothing Then
                database.Close()
            End If

            If lFilename <> "E-Log" Then Call BasNavy.SubMoveFiletoReadedFolder(lFilename)

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            Call BasLogTools.LogError(Err, "Error in metod " & methodName & ": " & ex.Message)

            If lFilename <> "E-Log" Then
                Call BasNavy.SubMoveToFailedFolder(lFilename)
            End If

            ' Closing the connection rolls back its open transaction and frees its locks, so the
            ' deletes below can run.
            If database IsNot Nothing Then database.Close()
            ' Same cleanup as in SubSaveLog: after any failure this callsign has no rows left in
            ' logs or qsos.
            Using cleanup As IDbConnection = BasDataTools.CreateConnection(strConnectCommand), command1 As IDbCommand = cleanup.CreateCommand()
                cleanup.Open()
                command1.CommandText = "delete from logs where lCallsign=" & Par(command1, lCallsign)
                command1.ExecuteNonQuery()
                command1.Parameters.Clear()
                command1.CommandText = "delete from qsos where qLogKey=" & Par(command1, lCallsign)
                command1.ExecuteNonQuery()
            End Using
        Finally
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Appends each QSO to a qsos table with another column set (qSent, qMsgOut, qReceived, qMsgIn,
    ''' qPoints) over the local connection string. Nothing is deleted first and there is no
    ''' transaction; each row opens and disposes its own connection, so rows already written stay
    ''' when a later one fails. A failing row is logged with its 1-based position and skipped.
    ''' </summary>
    Public Sub SubSaveLogtoLogger()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim a As Integer
            Dim strSql As String

            For a = 1 To Count
                Try

                    ' The QSO date stays VB's text of it, as Jet reads a time alone (no date) as its day zero.
                    Using database As IDbConnection = BasDataTools.CreateConnection(strConnectCommand), command0 As IDbCommand = database.CreateCommand()
                        ' qDate is quoted inline and qBand and QPoint go in as raw text, with the
                        ' rest as parameters. Par runs while the string is built, before Open,
                        ' since it needs only the command object.
                        strSql = "INSERT INTO qsos (qDate,qCallsign,qBand,qMode,qSent,qMsgOut,qReceived,qMsgIn,qPoints) " &
                            "VALUES ('" & Me(a).qDate & "'," & Par(command0, Me(a).qCallsign) & "," & Me(a).qBand & "," & Par(command0, Me(a).qMode) & "," & Par(command0, Me(a).qSnd) & "," & Par(command0, Me(a).qMessageOut) & "," & Par(command0, Me(a).qRvd) & "," & Par(command0, Me(a).qMessageIn) & "," & Me(a).QPoint & ")"
                        command0.CommandText = strSql
                        database.Open()
                        command0.ExecuteNonQuery()
                    End Using

                Catch ex As Exception
                    BasLogTools.LogError(Err, $"Error in line {a}: {ex.Message}")
                End Try
            Next

        Catch ex As Exception
            ' Reached only when something outside the per-row try throws, such as reading Count.
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            Call BasLogTools.LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        Finally
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Keeps a message only if its first two letters, in any case, match one of the ten listed
    ''' prefixes, and then returns it unchanged; otherwise returns "". Example: "mi12" comes back as
    ''' "mi12" and "XY12" as "", and a message shorter than two characters matches none of them.
    ''' </summary>
    Private Function QMes(ByVal Message As String) As String
        Select Case UCase(Left(Message, 2))
            Case "MI"
                Return Message
            Case "FN"
                Return Message
            Case "GR"
                Return Message
            Case "IN"
                Return Message
            Case "MA"
                Return Message
            Case "MF"
                Return Message
            Case "CA"
                Return Message
            Case "PN"
                Return Message
            Case "RN"
                Return Message
            Case "YO"
                Return Message
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Writes the same log row and QSO rows to ELogs and EQsos through connectionStringSQL, after
    ''' deleting this callsign's rows there. There is no transaction; on any exception the catch
    ''' deletes the callsign's rows again and rethrows, so the caller sees the error. The QSO date
    ''' goes through SQLPvm and a parameter, and each QSO's own qLogKey is written, while the
    ''' deletes match on lCallsign.
    ''' </summary>
    Public Sub SubSaveLogToServer()
        Dim a As Integer
        Dim strSql As String
        Dim iDupes As Integer = 0
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The connection and command are created and opened before the try; the Finally closes the
        ' connection on every path that reaches the try.
        Dim database As IDbConnection = BasDataTools.CreateConnection(connectionStringSQL)
        Dim command0 As IDbCommand = database.CreateCommand()
        database.Open()
        Try

            command0.CommandText = "delete from Elogs where lCallsign=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            command0.CommandText = "delete from Eqsos where qLogKey=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            strSql = "insert into ELogs (" & _
            "lContest," & _
            "lCallsign," & _
            "lOperator," & _
            "lBand," & _
            "lMode," & _
            "lPower," & _
            "lClass," & _
            "lAssisted," & _
            "lOperators," & _
            "lDuplicates," & _
            "lName," & _
            "lAddress," & _
            "lEmail," & _
            "lFilename," & _
            "lQsos," & _
            "lHandAdded," & _
            "lEl," & _
            "lMultiplayers," & _
            "lPoints," & _
            "lOpBand," & _
            "lOpMode," & _
            "lMember," & _
            "l1points," & _
            "l10points," & _
            "lReference," & _
            "lCheckLog" & _
            ") Values ("

            strSql = strSql & Par(command0, lContest) & ","
            strSql = strSql & Par(command0, lCallsign) & ","
            strSql = strSql & Par(command0, lOperator) & ","
            strSql = strSql & Par(command0, lBand) & ","
            strSql = strSql & Par(command0, lMode) & ","
            strSql = strSql & Par(command0, lPower) & ","
            strSql = strSql & Par(command0, lClass) & ","
            strSql = strSql & Par(command0, lAssisted) & ","
            strSql = strSql & Par(command0, lOperators) & ","
            strSql = strSql & Par(command0, lDuplicates) & ","
            strSql = strSql & Par(command0, lName) & ","
            strSql = strSql & Par(command0, Trim(lAddress)) & ","
            strSql = strSql & Par(command0, lEmail) & ","
            strSql = strSql & Par(command0, lFilename) & ","
            strSql = strSql & Count & ",0,"
            strSql = strSql & lEl & ","
            strSql = strSql & lMultiplayers & ","
            strSql = strSql & lPoints & ","
            strSql = strSql & Par(command0, lOpBand) & ","
            strSql = strSql & Par(command0, lOpMode) & ","
            strSql = strSql & Par(command0, lMember) & ","
            strSql = strSql & l1points & ","
            strSql = strSql & l10points & ","
            strSql = strSql & Par(command0, lReference) & ","
            strSql = strSql & lCheckLog & ")"


            command0.CommandText = strSql
            command0.ExecuteNonQuery()

            For a = 1 To Count

                Try

                    command0.Parameters.Clear()
                    strSql = "insert into EQsos (" & _
            "qWdate," & _
            "qUtc," & _
            "qDate," & _
            "qStation," & _
            "qMode," & _
            "qCallsign," & _
            "qMessageIn," & _
            "qMessageOut," & _
            "qRVD," & _
            "qSND," & _
            "qBand," & _
            "qDupe," & _
            "qPoint," & _
            "qConf," & _
            "qInf," & _
            "qLogKey) Values ("

                    strSql = strSql & Par(command0, Me(a).qWdate) & "," & Par(command0, Me(a).qUtc) & "," & Par(command0, SQLPvm(Me(a).qDate)) & "," & Par(command0, Me(a).qStation) & "," & _
                        Par(command0, Me(a).qMode) & ","
                    strSql = strSql & Par(command0, Me(a).qCallsign) & "," & Par(command0, UCase(Me(a).qMessageIn)) & "," & Par(command0, UCase(Me(a).qMessageOut)) & ","
                    strSql = strSql & Par(command0, Me(a).qRvd) & "," & Par(command0, Me(a).qSnd) & "," & Par(command0, Me(a).qBand) & ","
                    strSql = strSql & Me(a).qDupe & "," & Me(a).QPoint & "," & Me(a).QConf & "," & Par(command0, Me(a).QInf) & "," & Par(command0, Me(a).qLogKey) & ")"

                    command0.CommandText = strSql
                    command0.ExecuteNonQuery()

                Catch ex As Exception
                    ' Fallback for a failed insert as in SubSaveLog, with iDupes numbering the
                    ' dupe rows and qLogKey taken from the QSO.
                    iDupes += 1

                    command0.Parameters.Clear()
                    strSql = "insert into EQsos (" & _
            "qWdate," & _
            "qUtc," & _
            "qDate," & _
            "qStation," & _
            "qMode," & _
            "qCallsign," & _
            "qMessageIn," & _
            "qMessageOut," & _
            "qRVD," & _
            "qSND," & _
            "qBand," & _
            "qDupe," & _
            "qPoint," & _
            "qConf," & _
            "qInf," & _
            "qLogKey) Values ("

                    strSql = strSql & Par(command0, Me(a).qWdate) & "," & Par(command0, Me(a).qUtc) & "," & Par(command0, SQLPvm(Me(a).qDate)) & "," & Par(command0, Me(a).qStation) & "," & _
                        Par(command0, Me(a).qMode) & ","
                    strSql = strSql & Par(command0, Me(a).qCallsign) & "," & Par(command0, Me(a).qMessageIn) & "," & Par(command0, Me(a).qMessageOut) & ","
                    strSql = strSql & Par(command0, Me(a).qRvd) & "," & Par(command0, Me(a).qSnd) & "," & Par(command0, Me(a).qBand) & ","
                    strSql = strSql & iDupes & ",0,0,'Dupe'," & Par(command0, Me(a).qLogKey) & ")"

                    command0.CommandText = strSql
                    command0.ExecuteNonQuery()

                End Try
            Next

        Catch ex As Exception
            ' The cleanup reuses the same open connection, then Throw rethrows the original
            ' exception; if a delete here throws, that new exception propagates instead.
            command0.Parameters.Clear()
            command0.CommandText = "delete from Elogs where lCallsign=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            command0.CommandText = "delete from Eqsos where qLogKey=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()
            Throw
        Finally
            ' Cursor and connection are reset whether the save succeeded or rethrew.
            Windows.Forms.Cursor.Current = Cursors.Default
            database.Close()
        End Try


    End Sub
    ''' <summary>
    ''' Server copy for class D logs: the same steps as SubSaveLogToServer, except that QSO points
    ''' come from qPointx and both QSO inserts write this log's callsign as qLogKey.
    ''' </summary>
    Public Sub SubSaveLogToServerSWL()
        Dim a As Integer
        Dim strSql As String
        Dim iDupes As Integer = 0
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim database As IDbConnection = BasDataTools.CreateConnection(connectionStringSQL)
        Dim command0 As IDbCommand = database.CreateCommand()
        database.Open()
        Try

            command0.CommandText = "delete from Elogs where lCallsign=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            command0.CommandText = "delete from Eqsos where qLogKey=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            strSql = "insert into ELogs (" & _
            "lContest," & _
            "lCallsign," & _
            "lOperator," & _
            "lBand," & _
            "lMode," & _
            "lPower," & _
            "lClass," & _
            "lAssisted," & _
            "lOperators," & _
            "lDuplicates," & _
            "lName," & _
            "lAddress," & _
            "lEmail," & _
            "lFilename," & _
            "lQsos," & _
            "lHandAdded," & _
            "lEl," & _
            "lMultiplayers," & _
            "lPoints," & _
            "lOpBand," & _
            "lOpMode," & _
            "lMember," & _
            "l1points," & _
            "l10points," & _
            "lReference," & _
            "lCheckLog" & _
            ") Values ("

            strSql = strSql & Par(command0, lContest) & ","
            strSql = strSql & Par(command0, lCallsign) & ","
            strSql = strSql & Par(command0, lOperator) & ","
            strSql = strSql & Par(command0, lBand) & ","
            strSql = strSql & Par(command0, lMode) & ","
            strSql = strSql & Par(command0, lPower) & ","
            strSql = strSql & Par(command0, lClass) & ","
            strSql = strSql & Par(command0, lAssisted) & ","
            strSql = strSql & Par(command0, lOperators) & ","
            strSql = strSql & Par(command0, lDuplicates) & ","
            strSql = strSql & Par(command0, lName) & ","
            strSql = strSql & Par(command0, Trim(lAddress)) & ","
            strSql = strSql & Par(command0, lEmail) & ","
            strSql = strSql & Par(command0, lFilename) & ","
            strSql = strSql & Count & ",0,"
            strSql = strSql & lEl & ","
            strSql = strSql & lMultiplayers & ","
            strSql = strSql & lPoints & ","
            strSql = strSql & Par(command0, lOpBand) & ","
            strSql = strSql & Par(command0, lOpMode) & ","
            strSql = strSql & Par(command0, lMember) & ","
            strSql = strSql & l1points & ","
            strSql = strSql & l10points & ","
            strSql = strSql & Par(command0, lReference) & ","
            strSql = strSql & lCheckLog & ")"


            command0.CommandText = strSql
            command0.ExecuteNonQuery()

            For a = 1 To Count

                Try

                    command0.Parameters.Clear()
                    strSql = "insert into EQsos (" & _
            "qWdate," & _
            "qUtc," & _
            "qDate," & _
            "qStation," & _
            "qMode," & _
            "qCallsign," & _
            "qMessageIn," & _
            "qMessageOut," & _
            "qRVD," & _
            "qSND," & _
            "qBand," & _
            "qDupe," & _
            "qPoint," & _
            "qConf," & _
            "qInf," & _
            "qLogKey) Values ("

                    strSql = strSql & Par(command0, Me(a).qWdate) & "," & Par(command0, Me(a).qUtc) & "," & Par(command0, SQLPvm(Me(a).qDate)) & "," & Par(command0, Me(a).qStation) & "," & _
                        Par(command0, Me(a).qMode) & ","
                    strSql = strSql & Par(command0, Me(a).qCallsign) & "," & Par(command0, UCase(Me(a).qMessageIn)) & "," & Par(command0, UCase(Me(a).qMessageOut)) & ","
                    strSql = strSql & Par(command0, Me(a).qRvd) & "," & Par(command0, Me(a).qSnd) & "," & Par(command0, Me(a).qBand) & ","
                    strSql = strSql & Me(a).qDupe & "," & Me(a).qPointx & "," & Me(a).QConf & "," & Par(command0, Me(a).QInf) & "," & Par(command0, lCallsign) & ")"

                    command0.CommandText = strSql
                    command0.ExecuteNonQuery()

                Catch ex As Exception
                    iDupes += 1

                    command0.Parameters.Clear()
                    strSql = "insert into EQsos (" & _
            "qWdate," & _
            "qUtc," & _
            "qDate," & _
            "qStation," & _
            "qMode," & _
            "qCallsign," & _
            "qMessageIn," & _
            "qMessageOut," & _
            "qRVD," & _
            "qSND," & _
            "qBand," & _
            "qDupe," & _
            "qPoint," & _
            "qConf," & _
            "qInf," & _
            "qLogKey) Values ("

                    strSql = strSql & Par(command0, Me(a).qWdate) & "," & Par(command0, Me(a).qUtc) & "," & Par(command0, SQLPvm(Me(a).qDate)) & "," & Par(command0, Me(a).qStation) & "," & _
                        Par(command0, Me(a).qMode) & ","
                    strSql = strSql & Par(command0, Me(a).qCallsign) & "," & Par(command0, Me(a).qMessageIn) & "," & Par(command0, Me(a).qMessageOut) & ","
                    strSql = strSql & Par(command0, Me(a).qRvd) & "," & Par(command0, Me(a).qSnd) & "," & Par(command0, Me(a).qBand) & ","
                    strSql = strSql & iDupes & ",0,0,'Dupe'," & Par(command0, lCallsign) & ")"


                    command0.CommandText = strSql
                    command0.ExecuteNonQuery()
                End Try

            Next


        Catch ex As Exception

            command0.Parameters.Clear()
            command0.CommandText = "delete from Elogs where lCallsign=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()

            command0.Parameters.Clear()
            command0.CommandText = "delete from Eqsos where qLogKey=" & Par(command0, lCallsign)
            command0.ExecuteNonQuery()
            Throw

        Finally
            Windows.Forms.Cursor.Current = Cursors.Default
            database.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Appends each SWL QSO to a qsos table with paired columns (qCallsign1 and qCallsign2,
    ''' qReport1 with qMsg1, qReport2 with qMsg2) over one OleDb connection kept open for the whole
    ''' loop. Nothing is deleted first and there is no transaction; a failing row is logged with its
    ''' position and skipped.
    ''' </summary>
    Public Sub SubSaveLogtoLoggerSwl()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Using closes the connection after the loop, also when Open throws into the catch.
        Using databaseConnection As New OleDbConnection(strConnectCommand)
            Try
                databaseConnection.Open()

                Dim a As Integer
                Dim strSql As String
                Dim iPoints As Integer

                For a = 1 To Count
                    Try
                        iPoints = Me(a).QPoint
                        ' A QSO scores 0 when either message is empty or only spaces, and a
                        ' Nothing message counts as empty. Example: QPoint 10 with qMessageIn "  "
                        ' stores 0 points.
                        If Len(Trim(Me(a).qMessageOut + vbNullString)) = 0 Or Len(Trim(Me(a).qMessageIn + vbNullString)) = 0 Then iPoints = 0
                        ' OleDb binds ? markers by position, so the AddWithValue calls below must
                        ' follow these eleven columns in order; the names given to the parameters
                        ' are not matched against the SQL.
                        strSql = "INSERT INTO qsos (qDate,qLogKey, qCallsign1, qCallsign2, qBand, qMode, qReport1, qMsg1, qReport2, qMsg2, qPoints) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                        Using commandInsert As New OleDbCommand(strSql, databaseConnection)
                            Dim p = commandInsert.Parameters

                            ' AddWithValue takes each parameter's type from its value, so qDate
                            ' goes in with the type the QSO holds rather than as inline text as in
                            ' the other local inserts.
                            p.AddWithValue("@qDate", Me(a).qDate)
                            p.AddWithValue("@qLogK", lCallsign)
                            p.AddWithValue("@qCall1", Me(a).qStation)
                            p.AddWithValue("@qCall2", Me(a).qCallsign)
                            p.AddWithValue("@qBand", Me(a).qBand)
                            p.AddWithValue("@qMode", Me(a).qMode)
                            p.AddWithValue("@qRep1", Me(a).qSnd)
                            p.AddWithValue("@qMsg1", Me(a).qMessageOut)
                            p.AddWithValue("@qRep2", Me(a).qRvd)
                            p.AddWithValue("@qMsg2", Me(a).qMessageIn)
                            p.AddWithValue("@qPoints", iPoints)

                            commandInsert.ExecuteNonQuery()
                        End Using
                    Catch ex As Exception
                        BasLogTools.LogError(Err, $"Error in line {a}: {ex.Message}")
                    End Try
                Next

            Catch ex As Exception
                ' Reached when Open or code outside the per-row try throws; the error is logged
                ' and not rethrown.
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                BasLogTools.LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Finally
                ' Reset cursor back to default
                Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End Using
    End Sub

End Class

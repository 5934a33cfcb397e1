Imports System.Data.OleDb
Imports System.Text
Imports System.Text.RegularExpressions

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
    Public lQSos As Long
    Public lMultiplayers As Long
    Public lPoints As Long
    Public lHandAdded As Boolean
    Public lOperator As String = ""
    Public lClass As String = ""
    Public lOpBand As String = ""
    Public lOpMode As String = ""
    Public lMember As String = ""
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
    Private _lEmail As String = ""

    Private Function IsValidEmail(email As String) As Boolean
        Dim regex As New Regex("^[^\s@]+@[^\s@]+\.[^\s@]+$")
        Return regex.IsMatch(email)
    End Function

    Private mCol As Collection = New Collection
    Public Function Add(ByVal Key As Long) As ClsQso
        Dim objNewMember As ClsQso
        objNewMember = New ClsQso
        ' set the properties passed into the method
        objNewMember.Key = Key
        mCol.Add(objNewMember)
        Add = objNewMember
        objNewMember = Nothing
    End Function
    Default Public Property Item(ByVal vntIndexKey As Object) As ClsQso
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
        Set(value As ClsQso)
        End Set
    End Property
    Public Property Count As Object
        Get
            Count = mCol.Count()
        End Get
        Set(value As Object)
        End Set
    End Property
    Public Sub RemoveAll()
        mCol = Nothing
        mCol = New Collection
    End Sub

    Public Sub SubSaveLog()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim a As Integer, aho As String = "", aDupes As Integer = 0
        Try
            Dim memail As New ClsStationEMail
            memail.callsign = lCallsign
            memail.name = lName
            memail.email = lEmail
            memail.SubSaveEmail()
            memail = Nothing

            Dim database As IDbConnection = BasDataTools.CreateConnection(strConnectCommand)
            database.Open()

            Dim command0 As IDbCommand = database.CreateCommand()
            Dim transaction As IDbTransaction = database.BeginTransaction()
            command0.Transaction = transaction

            lAddress = lAddress.TrimEnd(","c)

            command0.CommandText = "delete from logs where lCallsign='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            command0.CommandText = "delete from qsos where qLogKey='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            aho = "insert into Logs (" & _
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

            aho = aho & "'" & lContest & "',"
            aho = aho & "'" & lCallsign & "',"
            aho = aho & "'" & lOperator & "',"
            aho = aho & "'" & lBand & "',"
            aho = aho & "'" & lMode & "',"
            aho = aho & "'" & lPower & "',"
            aho = aho & "'" & lClass & "',"
            aho = aho & "'" & lAssisted & "',"
            aho = aho & "'" & lOperators & "',"
            aho = aho & "'" & lDuplicates & "',"
            aho = aho & "'" & lName & "',"
            aho = aho & "'" & Cle(lAddress) & "',"
            aho = aho & "'" & lEmail & "',"
            aho = aho & "'" & lFilename & "',"
            aho = aho & Count & ",0,"
            aho = aho & lEl & ","
            aho = aho & lMultiplayers & ","
            aho = aho & lPoints & ","
            aho = aho & "'" & lOpBand & "',"
            aho = aho & "'" & lOpMode & "',"
            aho = aho & "'" & lMember & "',"
            aho = aho & l1points & ","
            aho = aho & l10points & ","
            aho = aho & "'" & lReference & "',"
            aho = aho & lCheckLog & ")"

            command0.CommandText = aho
            command0.ExecuteNonQuery()

            For a = 1 To Count

                Try

                    aho = "insert into Qsos (" & _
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
            "qLogKey) Values ('"

                    aho = aho & Me(a).qWdate & "','" & Me(a).qUtc & "','" & CDate(Me(a).qDate) & "','" & Me(a).qStation & "','" & _
                        Me(a).qMode & "','"
                    aho = aho & Me(a).qCallsign & "','" & UCase(Me(a).qMessageIn) & "','" & UCase(Me(a).qMessageOut) & "','"
                    aho = aho & Me(a).qRvd & "','" & Me(a).qSnd & "','" & Me(a).qBand & "',"
                    aho = aho & Me(a).qDupe & "," & Me(a).QPoint & "," & Me(a).QConf & ",'" & Me(a).QInf & "','" & lCallsign & "')"

                    command0.CommandText = aho
                    command0.ExecuteNonQuery()

                Catch ex As Exception
                    aDupes += 1
                    aho = "insert into Qsos (" & _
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
            "qLogKey) Values ('"

                    aho = aho & Me(a).qWdate & "','" & Me(a).qUtc & "','" & CDate(Me(a).qDate) & "','" & Me(a).qStation & "','" & _
                        Me(a).qMode & "','"
                    aho = aho & Me(a).qCallsign & "','" & Me(a).qMessageIn & "','" & Me(a).qMessageOut & "','"
                    aho = aho & Me(a).qRvd & "','" & Me(a).qSnd & "','" & Me(a).qBand & "',"
                    aho = aho & aDupes & ",0,0,'Dupe','" & lCallsign & "')"

                    command0.CommandText = aho
                    command0.ExecuteNonQuery()
                End Try
            Next

            transaction.Commit()


            Dim p As Integer = BasDataTools.FcnGetValue(Of Integer)("Select Sum(qpoint) from qsos where qLogkey='" & lCallsign & "'")
            Dim m As Integer
            If lClass <> "D" Then
                Dim strSQLLevel As String = "Select Count(*) FROM (Select DISTINCT qCallsign FROM Qsos WHERE qPoint = 10 And qLogkey = '" & lCallsign & "')"
                m = BasDataTools.GetRowCount(strSQLLevel)
            Else
                m = FcnMultiPlayersSWL(lCallsign)
            End If

            Dim strBuilder As New StringBuilder()
            Dim reader As IDataReader = BasDataTools.ExecuteReader("Select qCallsign,qUtc from Qsos Where qDupe>0 and qLogkey='" & lCallsign & "' order by Id", database)
            Dim strCallsign, strUtc As String
            Do While reader.Read()
                strCallsign = BasDataTools.GetValueOrDefault(Of String)(reader, "qCallsign")
                strUtc = BasDataTools.GetValueOrDefault(Of String)(reader, "qUtc")
                strBuilder.Append(strCallsign & " " & strUtc & " ")
            Loop
            Dim mDupe As String = strBuilder.ToString.Trim
            Dim ScoreTotal As Long = Math.Max(m, 1) * p

            aho = "UPDATE logs SET lMultiplayers=" & m & ", " & "lPoints=" & p & ", " & "lScoretotal=" & ScoreTotal & ", " & _
                  "lQsos=" & Count & ", " & "lDuplicates='" & CStr(mDupe) & "' " & _
                  "WHERE lCallsign='" & lCallsign & "'"
            command0.CommandText = aho
            command0.ExecuteNonQuery()


            If lClass <> "D" Then

                Dim iband As Integer = BasDataTools.GetRowCountWithConnection(database, "Select Count(qBand) from Qsos Where qStation='" & lCallsign & "' Group by qBand")
                If iband = 1 Then
                    lOpBand = "Single Band"
                Else
                    lOpBand = "All Band"

                End If

                Dim aOut As String = ""
                aOut = QMes(BasDataTools.GetDataRowWithSQLWithConnection(database, "Select qMessageOut from Qsos Where qStation='" & lCallsign & "' Group by qMessageOut"))
                If BasNavy.FcnMemberMessage(aOut) Then
                    lMember = "Naval Station"
                Else
                    lMember = "Non Naval Station"

                End If
                Dim bMultiOP As Boolean = False
                Dim astr() As String = Trim(lOperators).Split(CChar(" "))
                If UBound(astr) > 1 Then
                    bMultiOP = True

                End If
                If UCase(lOperators) = "MULTI-OP" Then
                    bMultiOP = True
                End If

                Dim memode As Integer = BasDataTools.GetRowCountWithConnection(database, "Select qMode from Qsos Where qLogkey='" & lCallsign & "' Group by qMode")
                If memode > 1 Then
                    lOpMode = "Mixed"
                Else
                    lOpMode = BasDataTools.GetDataRowWithSQLWithConnection(database, "Select qMode from Qsos Where qLogkey='" & lCallsign & "' Group by qMode")
                End If

                If lMember = "Naval Station" And lOpMode = "Mixed" Then lClass = "A"
                If lMember = "Naval Station" And lOpMode = "CW" Then lClass = "B"
                If lMember = "Naval Station" And lOpMode = "SSB" Then lClass = "C"
                If bMultiOP Then lClass = "E"
                If lMember = "Non Naval Station" Then lClass = "F"

                If BasNavy.IsClubCall(lCallsign) Then lClass = "E"

                aho = "Update logs set lMember='" & lMember & "',lOpMode='" & lOpMode & "',lOpBand='" & lOpBand & "',lClass='" & lClass & "' where lCallsign='" & lCallsign & "'"

                command0.CommandText = aho
                command0.ExecuteNonQuery()

            Else
                lMember = "SWL Station"
            End If

            If transaction IsNot Nothing Then
                transaction.Dispose()
            End If

            If database IsNot Nothing Then
                database.Close()
            End If

            If lFilename <> "E-Log" Then
                Call BasNavy.SubMoveFiletoReadedFolder(lFilename)
            End If

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            Call BasLogTools.LogError(Err, "Error in metod " & methodName & ": " & ex.Message)

            If lFilename <> "E-Log" Then
                Call BasNavy.SubMoveToFailedFolder(lFilename)
            End If

            BasDataTools.UpdateWithSQL("delete from logs where lCallsign='" & lCallsign & "'", False)
            BasDataTools.UpdateWithSQL("delete from qsos where qLogKey='" & lCallsign & "'", False)

        Finally
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try


    End Sub
    Public Sub SubSaveLogSWL()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim a As Integer
        Dim aho As String
        Dim aDupes As Integer = 0
        Try
            Dim memail As New ClsStationEMail
            memail.callsign = lCallsign
            memail.name = lName
            memail.email = lEmail
            memail.SubSaveEmail()
            memail = Nothing

            lMember = "SWL Station"
            lClass = "D"
            lAddress = lAddress.TrimEnd(","c)

            Dim database As IDbConnection = BasDataTools.CreateConnection(strConnectCommand)
            database.Open()

            Dim command0 As IDbCommand = database.CreateCommand()
            Dim transaction As IDbTransaction = database.BeginTransaction()
            command0.Transaction = transaction

            command0.CommandText = "delete from logs where lCallsign='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            command0.CommandText = "delete from qsos where qLogKey='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            aho = "insert into Logs (" & _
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

            aho = aho & "'" & lContest & "',"
            aho = aho & "'" & lCallsign & "',"
            aho = aho & "'" & lOperator & "',"
            aho = aho & "'" & lBand & "',"
            aho = aho & "'" & lMode & "',"
            aho = aho & "'" & lPower & "',"
            aho = aho & "'" & lClass & "',"
            aho = aho & "'" & lAssisted & "',"
            aho = aho & "'" & lOperators & "',"
            aho = aho & "'" & lDuplicates & "',"
            aho = aho & "'" & lName & "',"
            aho = aho & "'" & Cle(lAddress) & "',"
            aho = aho & "'" & lEmail & "',"
            aho = aho & "'" & lFilename & "',"
            aho = aho & Count & ",0,"
            aho = aho & lEl & ","
            aho = aho & lMultiplayers & ","
            aho = aho & lPoints & ","
            aho = aho & "'" & lOpBand & "',"
            aho = aho & "'" & lOpMode & "',"
            aho = aho & "'" & lMember & "',"
            aho = aho & l1points & ","
            aho = aho & l10points & ","
            aho = aho & "'" & lReference & "',"
            aho = aho & lCheckLog & ")"

            command0.CommandText = aho
            command0.ExecuteNonQuery()

            For a = 1 To Count

                Try

                    aho = "insert into Qsos (" & _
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
            "qLogKey) Values ('"

                    aho = aho & Me(a).qWdate & "','" & Me(a).qUtc & "','" & CDate(Me(a).qDate) & "','" & Me(a).qStation & "','" & _
                        Me(a).qMode & "','"
                    aho = aho & Me(a).qCallsign & "','" & UCase(Me(a).qMessageIn) & "','" & UCase(Me(a).qMessageOut) & "','"
                    aho = aho & Me(a).qRvd & "','" & Me(a).qSnd & "','" & Me(a).qBand & "',"
                    aho = aho & Me(a).qDupe & "," & Me(a).qPointx & "," & Me(a).QConf & ",'" & Me(a).QInf & "','" & lCallsign & "')"

                    command0.CommandText = aho
                    command0.ExecuteNonQuery()

                Catch ex As Exception
                    aDupes += 1
                    aho = "insert into Qsos (" & _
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
            "qLogKey) Values ('"

                    aho = aho & Me(a).qWdate & "','" & Me(a).qUtc & "','" & CDate(Me(a).qDate) & "','" & Me(a).qStation & "','" & _
                        Me(a).qMode & "','"
                    aho = aho & Me(a).qCallsign & "','" & Me(a).qMessageIn & "','" & Me(a).qMessageOut & "','"
                    aho = aho & Me(a).qRvd & "','" & Me(a).qSnd & "','" & Me(a).qBand & "',"
                    aho = aho & aDupes & ",0,0,'Dupe','" & lCallsign & "')"

                    command0.CommandText = aho
                    command0.ExecuteNonQuery()
                End Try
            Next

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
            BasDataTools.UpdateWithSQL("delete from logs where lCallsign='" & lCallsign & "'", False)
            BasDataTools.UpdateWithSQL("delete from qsos where qLogKey='" & lCallsign & "'", False)
        Finally
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try


    End Sub

    Public Sub SubSaveLogtoLogger()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim a As Integer
            Dim aho As String

            For a = 1 To Count
                Try

                    aho = "INSERT INTO qsos (qDate,qCallsign,qBand,qMode,qSent,qMsgOut,qReceived,qMsgIn,qPoints) " &
                        "VALUES ('" & Me(a).qDate & "','" & Me(a).qCallsign & "'," & Me(a).qBand & ",'" & Me(a).qMode & "','" & Me(a).qSnd & "','" & Me(a).qMessageOut & "','" & Me(a).qRvd & "','" & Me(a).qMessageIn & "'," & Me(a).QPoint & ")"
                    BasDataTools.UpdateWithSQL(aho, False)

                Catch ex As Exception

                End Try
            Next

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            Call BasLogTools.LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        Finally
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub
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
    Public Sub SubSaveLogToServer()
        Dim a As Integer
        Dim aho As String
        Dim iDupes As Integer = 0
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim database As IDbConnection = BasDataTools.CreateConnection(connectionStringSQL)
        Dim command0 As IDbCommand = database.CreateCommand()
        database.Open()
        Try

            command0.CommandText = "delete from Elogs where lCallsign='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            command0.CommandText = "delete from Eqsos where qLogKey='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            aho = "insert into ELogs (" & _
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

            aho = aho & "'" & lContest & "',"
            aho = aho & "'" & lCallsign & "',"
            aho = aho & "'" & lOperator & "',"
            aho = aho & "'" & lBand & "',"
            aho = aho & "'" & lMode & "',"
            aho = aho & "'" & lPower & "',"
            aho = aho & "'" & lClass & "',"
            aho = aho & "'" & lAssisted & "',"
            aho = aho & "'" & lOperators & "',"
            aho = aho & "'" & lDuplicates & "',"
            aho = aho & "'" & lName & "',"
            aho = aho & "'" & Cle(lAddress) & "',"
            aho = aho & "'" & lEmail & "',"
            aho = aho & "'" & lFilename & "',"
            aho = aho & Count & ",0,"
            aho = aho & lEl & ","
            aho = aho & lMultiplayers & ","
            aho = aho & lPoints & ","
            aho = aho & "'" & lOpBand & "',"
            aho = aho & "'" & lOpMode & "',"
            aho = aho & "'" & lMember & "',"
            aho = aho & l1points & ","
            aho = aho & l10points & ","
            aho = aho & "'" & lReference & "',"
            aho = aho & lCheckLog & ")"


            command0.CommandText = aho
            command0.ExecuteNonQuery()

            For a = 1 To Count

                Try

                    aho = "insert into EQsos (" & _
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
            "qLogKey) Values ('"

                    aho = aho & Me(a).qWdate & "','" & Me(a).qUtc & "','" & SQLPvm(Me(a).qDate) & "','" & Me(a).qStation & "','" & _
                        Me(a).qMode & "','"
                    aho = aho & Me(a).qCallsign & "','" & UCase(Me(a).qMessageIn) & "','" & UCase(Me(a).qMessageOut) & "','"
                    aho = aho & Me(a).qRvd & "','" & Me(a).qSnd & "','" & Me(a).qBand & "',"
                    aho = aho & Me(a).qDupe & "," & Me(a).QPoint & "," & Me(a).QConf & ",'" & Me(a).QInf & "','" & Me(a).qLogKey & "')"

                    command0.CommandText = aho
                    command0.ExecuteNonQuery()

                Catch ex As Exception
                    iDupes += 1

                    aho = "insert into EQsos (" & _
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
            "qLogKey) Values ('"

                    aho = aho & Me(a).qWdate & "','" & Me(a).qUtc & "','" & SQLPvm(Me(a).qDate) & "','" & Me(a).qStation & "','" & _
                        Me(a).qMode & "','"
                    aho = aho & Me(a).qCallsign & "','" & Me(a).qMessageIn & "','" & Me(a).qMessageOut & "','"
                    aho = aho & Me(a).qRvd & "','" & Me(a).qSnd & "','" & Me(a).qBand & "',"
                    aho = aho & iDupes & ",0,0,'Dupe','" & Me(a).qLogKey & "')"

                    command0.CommandText = aho
                    command0.ExecuteNonQuery()

                End Try
            Next

        Catch ex As Exception
            command0.CommandText = "delete from Elogs where lCallsign='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            command0.CommandText = "delete from Eqsos where qLogKey='" & lCallsign & "'"
            command0.ExecuteNonQuery()
        Finally
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        database.Close()


    End Sub
    Public Sub SubSaveLogToServerSWL()
        Dim a As Integer
        Dim aho As String
        Dim iDupes As Integer = 0
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim database As IDbConnection = BasDataTools.CreateConnection(connectionStringSQL)
        Dim command0 As IDbCommand = database.CreateCommand()
        database.Open()
        Try

            command0.CommandText = "delete from Elogs where lCallsign='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            command0.CommandText = "delete from Eqsos where qLogKey='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            aho = "insert into ELogs (" & _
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

            aho = aho & "'" & lContest & "',"
            aho = aho & "'" & lCallsign & "',"
            aho = aho & "'" & lOperator & "',"
            aho = aho & "'" & lBand & "',"
            aho = aho & "'" & lMode & "',"
            aho = aho & "'" & lPower & "',"
            aho = aho & "'" & lClass & "',"
            aho = aho & "'" & lAssisted & "',"
            aho = aho & "'" & lOperators & "',"
            aho = aho & "'" & lDuplicates & "',"
            aho = aho & "'" & lName & "',"
            aho = aho & "'" & Cle(lAddress) & "',"
            aho = aho & "'" & lEmail & "',"
            aho = aho & "'" & lFilename & "',"
            aho = aho & Count & ",0,"
            aho = aho & lEl & ","
            aho = aho & lMultiplayers & ","
            aho = aho & lPoints & ","
            aho = aho & "'" & lOpBand & "',"
            aho = aho & "'" & lOpMode & "',"
            aho = aho & "'" & lMember & "',"
            aho = aho & l1points & ","
            aho = aho & l10points & ","
            aho = aho & "'" & lReference & "',"
            aho = aho & lCheckLog & ")"


            command0.CommandText = aho
            command0.ExecuteNonQuery()

            For a = 1 To Count

                Try

                    aho = "insert into EQsos (" & _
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
            "qLogKey) Values ('"

                    aho = aho & Me(a).qWdate & "','" & Me(a).qUtc & "','" & SQLPvm(Me(a).qDate) & "','" & Me(a).qStation & "','" & _
                        Me(a).qMode & "','"
                    aho = aho & Me(a).qCallsign & "','" & UCase(Me(a).qMessageIn) & "','" & UCase(Me(a).qMessageOut) & "','"
                    aho = aho & Me(a).qRvd & "','" & Me(a).qSnd & "','" & Me(a).qBand & "',"
                    aho = aho & Me(a).qDupe & "," & Me(a).qPointx & "," & Me(a).QConf & ",'" & Me(a).QInf & "','" & lCallsign & "')"

                    command0.CommandText = aho
                    command0.ExecuteNonQuery()

                Catch ex As Exception
                    iDupes += 1

                    aho = "insert into EQsos (" & _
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
            "qLogKey) Values ('"

                    aho = aho & Me(a).qWdate & "','" & Me(a).qUtc & "','" & SQLPvm(Me(a).qDate) & "','" & Me(a).qStation & "','" & _
                        Me(a).qMode & "','"
                    aho = aho & Me(a).qCallsign & "','" & Me(a).qMessageIn & "','" & Me(a).qMessageOut & "','"
                    aho = aho & Me(a).qRvd & "','" & Me(a).qSnd & "','" & Me(a).qBand & "',"
                    aho = aho & iDupes & ",0,0,'Dupe','" & lCallsign & "')"


                    command0.CommandText = aho
                    command0.ExecuteNonQuery()
                End Try

            Next


        Catch ex As Exception

            command0.CommandText = "delete from Elogs where lCallsign='" & lCallsign & "'"
            command0.ExecuteNonQuery()

            command0.CommandText = "delete from Eqsos where qLogKey='" & lCallsign & "'"
            command0.ExecuteNonQuery()

        Finally
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        database.Close()

    End Sub

    Public Sub SubSaveLogtoLoggerSwl()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Using databaseConnection As New OleDbConnection(strConnectCommand)
            Try
                databaseConnection.Open()

                Dim a As Integer
                Dim aho As String
                Dim iPoints As Integer

                For a = 1 To Count
                    Try
                        iPoints = Me(a).QPoint
                        If Len(Trim(Me(a).qMessageOut + vbNullString)) = 0 Or Len(Trim(Me(a).qMessageIn + vbNullString)) = 0 Then iPoints = 0
                        aho = "INSERT INTO qsos (qDate,qLogKey, qCallsign1, qCallsign2, qBand, qMode, qReport1, qMsg1, qReport2, qMsg2, qPoints) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                        Using commandInsert As New OleDbCommand(aho, databaseConnection)
                            Dim p = commandInsert.Parameters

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
                        BasLogTools.LogError(ex, $"Error in line {a}: {ex.Message}")
                    End Try
                Next

            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                BasLogTools.LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Finally
                ' Reset cursor back to default
                Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End Using
    End Sub

End Class

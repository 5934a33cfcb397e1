''' <summary>
''' Holds one station's log header fields and an ordered list of its contacts, and works out scores
''' and summaries from that list. ReadStationLog is the only filler: it needs lCallsign set first,
''' copies the matching Logs row into the header fields, and appends that station's Qsos rows in
''' date order. The scoring and summary functions then walk the contacts by 1-based position. The
''' total is points times multipliers, and both are counted from each contact's QPoint.
''' </summary>
Public Class ClsSationLog
    Public Key As Integer
    Public Id As Long
    Public lContest As String = ""
    Public lCallsign As String = ""
    Public lBand As String = ""
    Public lMode As String = ""
    Public lPower As String = ""
    Public lAssisted As String = ""
    Public lOperators As String = ""
    Public lName As String = ""
    Public lAddress As String = ""
    Public lEmail As String = ""
    Public lFilename As String = ""
    Public lHandAdded As Boolean
    Public lOperator As String = ""
    Public lClass As String = ""
    Public lEl As Integer
    Public l1points As Integer
    Public l10points As Integer
    Public lReference As String = ""
    ''' <summary>
    ''' Items go in without a string key, so every lookup is by 1-based position. The Key given to
    ''' Add is only stored on the contact.
    ''' </summary>
    Private mCol As New Collection
    ''' <summary>
    ''' Appends at the end. Item(Key) finds the new contact only when Key equals its position, which
    ''' ReadStationLog keeps true.
    ''' </summary>
    Public Function Add(Key As Long) As ClsQso
        Dim objNewMember As New ClsQso
        objNewMember.Key = Key
        mCol.Add(objNewMember)

        Add = objNewMember
        objNewMember = Nothing
    End Function
    ''' <summary>
    ''' Positions run from 1 to Count, and any other index fails in the Collection lookup.
    ''' Assignments are accepted and then ignored.
    ''' </summary>
    Default Public Property Item(vntIndexKey As Object) As ClsQso
        Get
            Item = mCol(vntIndexKey)
        End Get
        Set(value As ClsQso)

        End Set
    End Property
    ''' <summary>
    ''' The type is untyped Object, and the setter discards its value.
    ''' </summary>
    Public Property Count
        Get
            Count = mCol.Count
        End Get
        Set(value)

        End Set
    End Property
    ''' <summary>
    ''' Clears the contacts only. The header fields keep their values.
    ''' </summary>
    Public Sub RemoveAll()
        mCol = Nothing
        mCol = New Collection
    End Sub
    ''' <summary>
    ''' For example, 25 points with 3 ten-point contacts gives 25 * 3 = 75.
    ''' </summary>
    Function lScoretotal() As Integer
        lScoretotal = lPoints() * lmultiplayers()
    End Function
    Function lQsos() As Integer
        lQsos = Count
    End Function
    ''' <summary>
    ''' Adds up QPoint over all contacts, so an empty log scores 0.
    ''' </summary>
    Function lPoints() As Integer
        Dim i As Integer
        Dim intPoints As Integer = 0
        For i = 1 To Count
            intPoints = intPoints + Me.Item(i).QPoint
        Next i
        lPoints = intPoints
    End Function
    ''' <summary>
    ''' Returns the callsigns of contacts with qDupe = 1, joined by commas, with the last comma cut
    ''' off. For example, two dupes give "AB1,CD2", and none gives "".
    ''' </summary>
    Function lDuplicates() As String
        Dim i As Integer
        Dim strdupesout As String = ""
        For i = 1 To Count
            If Me.Item(i).qDupe = 1 Then
                strdupesout = strdupesout + Me.Item(i).qCallsign + ","
            End If
        Next i
        If strdupesout.Length > 0 Then
            strdupesout = strdupesout.Substring(0, strdupesout.Length - 1)
        End If
        lDuplicates = strdupesout
    End Function
    ''' <summary>
    ''' Counts the contacts worth exactly 10 points. A count of 0 is raised to 1, so a log with none
    ''' still scores its points rather than 0.
    ''' </summary>
    Function lmultiplayers() As Integer
        Dim i As Integer
        Dim intMultipliers As Integer = 0
        For i = 1 To Count
            If Me.Item(i).QPoint() = 10 Then
                intMultipliers = intMultipliers + 1
            End If
        Next i
        If intMultipliers = 0 Then
            intMultipliers = 1
        End If
        lmultiplayers = intMultipliers
    End Function
    ''' <summary>
    ''' Compares every contact's mode with the first one's, and any difference gives "Mixed". An
    ''' empty log returns "".
    ''' </summary>
    Function lOpMode() As String
        Dim i As Integer
        Dim Multi As Boolean
        Dim firstMode As String = ""

        For i = 1 To Count
            If i = 1 Then firstMode = Me.Item(i).qMode
            If Me.Item(i).qMode <> firstMode Then
                Multi = True
            End If
        Next i
        If Multi = True Then
            lOpMode = "Mixed"
        Else
            lOpMode = firstMode
        End If
    End Function
    Function lMember() As String
        Try
            ' Only the first contact's sent message is read. On an empty log Item(1) throws, and
            ' the Catch turns that into "Non Naval Station".
            Dim prefix As String = UCase(Left(Me.Item(1).qMessageOut, 2))
            Select Case prefix
                Case "MI", "FN", "GR", "IN", "MA", "MF", "CA", "PN", "RN", "YO"
                    lMember = "Naval Station"
                Case Else
                    lMember = "Non Naval Station"
            End Select
        Catch ex As Exception
            Dim strProc As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & strProc & ": " & ex.Message)
            LogError(Err, "Error in metod " & strProc & ": " & ex.Message)
            lMember = "Non Naval Station"
        End Try

    End Function
    ''' <summary>
    ''' Splits on spaces and drops empty entries. "A  B" gives 2 operators and so True, while "" or
    ''' "A" gives False.
    ''' </summary>
    Function MultiOp() As Boolean
        Try
            Dim operators() As String = lOperators.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Return operators.Length > 1
        Catch ex As Exception
            Dim strProc As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in method " & strProc & ": " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Works like lOpMode but on the band numbers. An empty log or one band gives "Single Band".
    ''' </summary>
    Function lOpBand() As String
        Dim i As Integer
        Dim Multi As Boolean
        Dim firstBand As Integer

        For i = 1 To Count
            If i = 1 Then firstBand = Me.Item(i).qBand
            If Me.Item(i).qBand <> firstBand Then
                Multi = True
            End If
        Next i
        If Multi = True Then
            lOpBand = "All Band"
        Else
            lOpBand = "Single Band"
        End If
    End Function
    ''' <summary>
    ''' Each Logs row overwrites the header fields, and its contacts are added after any already
    ''' held. Call RemoveAll first to avoid counting contacts twice. lContest is always set to
    ''' "NAVAL" and not read from the row.
    ''' </summary>
    Public Sub ReadStationLog() ' Get Station Qsos 
        Dim cn As IDbConnection = CreateConnection(strConnectCommand)
        cn.Open()
        ' Open sits outside the Try, so its exception reaches the caller instead of LogError. A
        ' failed query is logged and the connection closed.
        Try
            Dim readerlogs As IDataReader = ExecuteReader("Select * FROM Logs where lCallsign='" & Replace(lCallsign, "'", "''") & "'", cn)

            While readerlogs.Read

                lCallsign = GetValueOrDefault(Of String)(readerlogs, "lCallsign")
                lAddress = GetValueOrDefault(Of String)(readerlogs, "lAddress")
                lAssisted = GetValueOrDefault(Of String)(readerlogs, "lAssisted")
                lBand = GetValueOrDefault(Of String)(readerlogs, "lBand")
                lClass = GetValueOrDefault(Of String)(readerlogs, "lClass")
                lOperator = GetValueOrDefault(Of String)(readerlogs, "lOperator")
                lContest = "NAVAL"
                lName = GetValueOrDefault(Of String)(readerlogs, "lname")
                lOperators = GetValueOrDefault(Of String)(readerlogs, "lOperators")
                lPower = GetValueOrDefault(Of String)(readerlogs, "lPower")
                lMode = GetValueOrDefault(Of String)(readerlogs, "lMode")
                lEmail = GetValueOrDefault(Of String)(readerlogs, "lEmail")
                lFilename = GetValueOrDefault(Of String)(readerlogs, "lFilename")
                lEl = GetValueOrDefault(Of Integer)(readerlogs, "lEl")
                l1points = GetValueOrDefault(Of Integer)(readerlogs, "l1points")
                l10points = GetValueOrDefault(Of Integer)(readerlogs, "l10points")
                lReference = GetValueOrDefault(Of String)(readerlogs, "lReference")
                Dim i As Integer = Count + 1
                ' Contacts link to the log through qLogKey holding the callsign. Ordering by qDate
                ' makes position order chronological, which lOpMode and lMember depend on for
                ' their "first" contact.
                Dim readerqso As IDataReader = ExecuteReader("SELECT * FROM Qsos where qLogKey='" & Replace(lCallsign, "'", "''") & "' order by qDate", cn)
                While readerqso.Read
                    ' Add appends, so i starts after the contacts already held and Item(i) is the
                    ' contact just added.
                    Add(i)
                    Me.Item(i).qStation = GetValueOrDefault(Of String)(readerqso, "qStation")
                    Me.Item(i).qWdate = GetValueOrDefault(Of String)(readerqso, "qWdate")
                    Me.Item(i).qDate = GetValueOrDefault(Of Date)(readerqso, "qDate")
                    Me.Item(i).qUtc = GetValueOrDefault(Of String)(readerqso, "qUTC")
                    Me.Item(i).qCallsign = GetValueOrDefault(Of String)(readerqso, "qCallsign")
                    Me.Item(i).qMessageIn = GetValueOrDefault(Of String)(readerqso, "qMessageIn")
                    Me.Item(i).qMessageOut = GetValueOrDefault(Of String)(readerqso, "qMessageOut")
                    Me.Item(i).qRvd = GetValueOrDefault(Of String)(readerqso, "qRvd")
                    Me.Item(i).qSnd = GetValueOrDefault(Of String)(readerqso, "qSnd")
                    Me.Item(i).qBand = GetValueOrDefault(Of Long)(readerqso, "qBand")
                    Me.Item(i).qMode = GetValueOrDefault(Of String)(readerqso, "qMode")
                    Me.Item(i).qDupe = GetValueOrDefault(Of Integer)(readerqso, "qDupe")

                    ' Moves i forward together with the Collection's count, so the next Add lands
                    ' at position i.
                    i = i + 1
                End While
                readerqso.Close()
            End While
            readerlogs.Close()
        Catch ex As Exception
            Dim strProc As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " & strProc & ": " & ex.Message)
            LogError(Err, "Error in metod " & strProc & ": " & ex.Message)
        Finally
            ' Runs on success and on a logged failure, so the connection opened above is always
            ' closed.
            cn.Close()
        End Try

    End Sub
End Class

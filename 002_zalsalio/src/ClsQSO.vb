' Holds one QSO and turns its raw values into scores and a status. BandX and ModeX normalise a
' frequency or mode string and also store the result in qBand or qMode. QPoint scores the QSO 0, 1
' or 10 from the first two letters of the exchanged messages. QConf builds a status code on top of
' that score and the reference checks in BasNavy, and QInf turns that code into text. qDupe,
' qStation, qLogKey and both messages must be set before scoring, because QPoint reads all of
' them.
Imports System.Reflection

''' <summary>
''' Class for individual QSO
''' </summary>
Public Class ClsQso
    Public Key As Long
    Public Id As Long
    Public qStation As String = ""
    Public qMode As String = ""
    Public qRvd As String = ""
    Public qSnd As String = ""
    Public qPointx As Integer
    Public qCallsign As String = ""
    Public qMessageIn As String = ""
    Public qMessageOut As String = ""
    Public qDupe As Integer
    Public qWdate As String = ""
    Public qUtc As String = ""
    Public qDate As Date
    Public qBand As Integer
    Private _qLogKey As String = "" ' Private field for the property

    ''' <summary>
    ''' Mutates Band value from frequency target to common value
    ''' </summary>
    Public Function BandX(BandY As Integer) As Integer

        ' Frequencies in kHz inside a band's range become the band in metres, with both ends
        ' inclusive. For example, 7050 becomes 40 and 3800 becomes 80. Any other value, including
        ' one already given in metres such as 20, is returned and stored unchanged.
        Select Case BandY
            Case 3500 To 3800
                BandX = 80
            Case 7000 To 7200
                BandX = 40
            Case 14000 To 14350
                BandX = 20
            Case 21000 To 21450
                BandX = 15
            Case 28000 To 29700
                BandX = 10
            Case Else
                BandX = BandY
        End Select
        qBand = BandX
        Return BandX
    End Function

    ''' <summary>
    ''' Mutates bad mode value
    ''' </summary>
    Public Function ModeX(ModeY As String) As String

        ' Only the exact, case-sensitive string "CW" stays CW. Anything else, including "cw",
        ' "RTTY" or Nothing, becomes "SSB".
        Select Case ModeY
            Case "CW"
            Case Else
                qMode = "SSB"
                Return qMode
        End Select

        qMode = "CW"
        Return qMode
    End Function

    ''' <summary>
    '''  Calculated Points
    ''' </summary>
    Public Function QPoint() As Integer

        ' qDupe is an Integer used as a Boolean, so any nonzero value scores 0.
        If qDupe Then
            QPoint = 0
            Exit Function
        End If

        Try
            ' The If(x, "") coalescing stops a Nothing message or station from throwing on .Length
            ' or .Trim.
            Dim strMessageIn As String = If(qMessageIn, "")
            Dim strMessageOut As String = If(qMessageOut, "")
            Dim strStation As String = If(qStation, "")
            Dim strLogKey As String = If(qLogKey, "")

            ' Scoring checks the uppercased first two characters of each message against these
            ' prefixes. For example, "mi123" gives "MI", which is in the list.
            Dim validList As String() = {"MI", "FN", "GR", "IN", "MA", "MF", "CA", "PN", "RN", "YO"}
            Dim TwoCharIn As String = ""
            Dim TwoCharOut As String = ""

            If strMessageIn.Length >= 2 Then TwoCharIn = UCase(Left(strMessageIn, 2))
            If strMessageOut.Length >= 2 Then TwoCharOut = UCase(Left(strMessageOut, 2))

            ' Branch where I act as checklogger ???
            If strStation <> strLogKey Then

                ' When the station is not the log key (another station's log), both messages must
                ' be non-blank or the QSO scores 0. After that, a listed prefix in either message
                ' scores 10 and anything else scores 1. For example, received "FN12" with sent
                ' "599" scores 10.
                If strMessageIn.Trim = "" OrElse strMessageOut.Trim = "" Then
                    QPoint = 0
                    Exit Function
                End If

                Dim isValid As Boolean = False
                For Each s In validList
                    If s = TwoCharIn OrElse s = TwoCharOut Then
                        isValid = True
                        Exit For
                    End If
                Next

                If isValid Then
                    QPoint = 10
                Else
                    QPoint = 1
                End If

            Else
                ' Normal case (my own log) reference represents my member nro. and must be in the list
                Dim isValid As Boolean = False
                ' In the station's own log, only the received message's prefix counts. Blank
                ' messages score 1 here, not 0.
                For Each s In validList
                    If s = TwoCharIn Then
                        isValid = True
                        Exit For
                    End If
                Next

                If isValid Then
                    QPoint = 10
                Else
                    QPoint = 1
                End If
            End If
        Catch
            ' Any exception scores the QSO as 0 and is not logged.
            QPoint = 0
        End Try

    End Function

    ''' <summary>
    '''  Calculated Points
    ''' </summary>
    Public Function QPointOld() As Integer

        ' Uses the same scoring rules as QPoint without the Nothing guards. A Nothing message
        ' makes .Length throw, and that is logged and scores 0.
        If qDupe Then
            QPointOld = 0
            Exit Function
        End If

        Try
            Dim strMemberships As String()
            ReDim strMemberships(9)
            Dim TwoCharIn As String
            Dim TwoCharOut As String
            strMemberships(0) = "MI"
            strMemberships(1) = "FN"
            strMemberships(2) = "GR"
            strMemberships(3) = "IN"
            strMemberships(4) = "MA"
            strMemberships(5) = "MF"
            strMemberships(6) = "CA"
            strMemberships(7) = "PN"
            strMemberships(8) = "RN"
            strMemberships(9) = "YO"   'Memberships modif 16.06.2011
            If qMessageIn.Length >= 2 Then
                TwoCharIn = UCase(Left(qMessageIn, 2))
            Else
                TwoCharIn = ""
            End If
            If qMessageOut.Length >= 2 Then
                TwoCharOut = UCase(Left(qMessageOut, 2))
            Else
                TwoCharOut = ""
            End If
            ' Branch where I act as checklogger ???
            If qStation <> qLogKey Then
                If qMessageIn Is Nothing OrElse qMessageIn.Trim = "" OrElse qMessageOut Is Nothing OrElse qMessageOut.Trim = "" Then
                    QPointOld = 0
                    Exit Function
                End If
                If strMemberships.Contains(TwoCharIn) OrElse strMemberships.Contains(TwoCharOut) Then QPointOld = 10 : Exit Function
                QPointOld = 1
            Else
                If strMemberships.Contains(TwoCharIn) Then QPointOld = 10 : Exit Function
                QPointOld = 1
            End If
        Catch ex As Exception
            Dim strSub As String = MethodInfo.GetCurrentMethod().Name
            BasLogTools.LogError(Err, "Error in method " & strSub & ": " & ex.Message)
            QPointOld = 0
        End Try


    End Function
    ''' <summary>
    ''' Confirmation of reference
    ''' </summary>
    Public Function QConf() As Integer
        ' For 10 points, a nonzero result from the reference check is returned as the code.
        ' Otherwise the code is 4 if the callsign derived from the reference differs from
        ' qCallsign, and 0 if it matches. One point gives 1, and 0 points give 0. QPoint may run
        ' twice.
        If QPoint() = 10 Then
            Dim Res As Integer = BasNavy.FcnIsCorrectReferenceAcces(qCallsign, qMessageIn)
            If Res Then QConf = Res : Exit Function
            If BasNavy.FcnCallFromReferenceAcces(qStation, qMessageIn) <> qCallsign Then QConf = 4 : Exit Function
            QConf = 0
        ElseIf QPoint() = 1 Then
            QConf = 1
        Else
            QConf = 0
        End If
    End Function


    ''' <summary>
    ''' Comment of reference
    ''' </summary>
    Public Function QInf() As String
        ' Codes 2, 3, 5 and 6 can only come from FcnIsCorrectReferenceAcces's result. Code 0 reads
        ' "Incomplete" for another station's log and "Dupe" for the station's own log.
        Select Case QConf()
            Case 0
                If qStation <> qLogKey Then
                    QInf = "Incomplete"
                Else
                    QInf = "Dupe"
                End If
            Case 1
                QInf = "No Checklog"
            Case 2
                QInf = "Occurs in both logs"
            Case 3
                QInf = "HandChecked /Accepted"
            Case 4
                QInf = "Check  callsign / membership"
            Case 5
                QInf = "Not in both logs"
            Case 6
                QInf = "HandChecked /Abandoned"
            Case Else
                QInf = ""

        End Select
    End Function

    Public Property qLogKey As String
        Get
            ' An empty or Nothing key falls back to qStation, so a QSO with no log key is scored
            ' as the station's own log.
            Return If(String.IsNullOrEmpty(_qLogKey), qStation, _qLogKey)
        End Get
        Set(value As String)
            _qLogKey = value
        End Set
    End Property
End Class

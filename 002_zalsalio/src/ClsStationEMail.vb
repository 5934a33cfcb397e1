' Saves one station's callsign, name and e-mail address to the stationemails table on SQL Server.
' Any earlier row for that callsign is replaced.
Imports System.Text.RegularExpressions

Public Class ClsStationEMail
    Public Key As Integer
    Public Id As Long

    Public callsign As String = ""
    Public name As String = ""
    Public email As String = ""

    ''' <summary>
    ''' Returns without saving if the callsign or e-mail is empty or the address fails the pattern.
    ''' The delete-then-insert keeps one row per callsign. The address is stored in lower case. A
    ''' database failure is logged rather than thrown.
    ''' </summary>
    Sub SubSaveEmail()
        If callsign = "" Then
            Exit Sub
        End If
        If email = "" Then
            Exit Sub
        End If
        If IsItValidEmailAddress() = False Then
            Exit Sub
        End If
        Try
            Dim connStationEmails As New SqlClient.SqlConnection(connectionStringSQL)
            connStationEmails.Open()
            UpDataWithSQLserver(connStationEmails, "delete from stationemails where callsign='" & Replace(callsign, "'", "''") & "'")
            UpDataWithSQLserver(connStationEmails, "insert into stationemails (callsign,name,email) values ('" & Replace(callsign, "'", "''") & "','" & Cle(name) & "','" & Replace(LCase(email), "'", "''") & "')")
            connStationEmails.Close()
        Catch ex As Exception
            Dim strProc As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & strProc & ": " & ex.Message)
        End Try
    End Sub

    Private Function IsItValidEmailAddress() As Boolean
        Dim reg As Regex = New Regex("^[^\s@]+@[^\s@]+\.[^\s@]+$")
        Return reg.IsMatch(email)
    End Function

End Class

''' <summary>
''' Class for members
''' </summary>
Public Class ClsMember
    ''' <summary>
    ''' Set by the owning list's Add to this member's 1-based position.
    ''' </summary>
    Public Key As Integer
    Public Id As Long
    Public Callsign As String = ""
    Public Reference As String = ""
    Public Name As String = ""
    Public Pref As String = ""
    Public Suff As Integer
End Class

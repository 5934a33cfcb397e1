''' <summary>
''' Class for storing application data stored in OLE database
''' </summary>
Public Class ClsParameters
    ''' <summary>
    ''' These defaults apply until stored settings are loaded: CW on 80 m, with the numeric flags at
    ''' 0.
    ''' </summary>
    Public parCallsign As String = ""
    Public parMemberNro As String = ""
    Public parClass As String = ""
    Public parName As String = ""
    Public parOperators As String = ""
    Public parAddress As String = ""
    Public parEmail As String = ""
    Public parSingleClub As Integer = 0
    Public parLatestMsgOut As Integer = 0
    Public parMode As String = "CW"
    Public parBand As String = "80"
End Class

''' <summary>
''' Class for storing potential multiplayers data
''' </summary>
Public Class clsMultiplayers
    Public Property OwnerStation As String
    Public Property Callsign As String
    Public Property Navalid As String

    ''' <summary>
    ''' Compares callsign and navalid
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' Two entries are equal when Callsign and Navalid match, whatever OwnerStation is, so hash
        ' sets keep one entry per pair.
        Dim other As clsMultiplayers = TryCast(obj, clsMultiplayers)
        If other Is Nothing Then Return False
        Return Callsign = other.Callsign AndAlso Navalid = other.Navalid
    End Function

    ''' <summary>
    ''' XORs the hashes of the same two fields Equals compares, so equal objects hash alike. A
    ''' Nothing field counts as 0.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim hash1 As Integer = If(Callsign IsNot Nothing, Callsign.GetHashCode(), 0)
        Dim hash2 As Integer = If(Navalid IsNot Nothing, Navalid.GetHashCode(), 0)
        Return hash1 Xor hash2
    End Function

End Class

''' <summary>
''' Holds ClsStationEMail records in a 1-based Collection without string keys, so Item and Remove
''' work by position. Add only stores Key on the record. The Count and Item setters ignore their
''' values.
''' </summary>
Public Class ClsStationEmails
    Public Key As Integer
    Dim mCol As New Collection
    Public Function Add(Key As Integer) As ClsStationEMail
        Dim objNewMember As New ClsStationEMail
        objNewMember.Key = Key
        mCol.Add(objNewMember)

        Add = objNewMember
        objNewMember = Nothing
    End Function
    Public Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
        Set(value As Integer)

        End Set
    End Property

    Default Public Property Item(vntIndexKey As Object) As ClsStationEMail
        Get
            Item = mCol(vntIndexKey)
        End Get
        Set(value As ClsStationEMail)

        End Set
    End Property
    ''' <summary>
    ''' Later records each move down one position.
    ''' </summary>
    Public Sub Remove(vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub
End Class

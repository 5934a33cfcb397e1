''' <summary>
''' Class for Providence other than Access database members
''' </summary>
Public Class ClsNewData
    ''' <summary>
    ''' Same 1-based positional collection of ClsMember as ClsMembers, but it has no load method and
    ''' is filled only through Add.
    ''' </summary>
    Public Key As Integer
    Private mCol As New Collection

    ''' <summary>
    ''' Add ClsMember Object
    ''' </summary>
    Public Function Add(Key As Integer) As ClsMember

        ' create a new object
        Dim objNewMember As ClsMember
        objNewMember = New ClsMember

        ' set the properties passed into the method
        objNewMember.Key = Key

        mCol.Add(objNewMember)

        ' return the object created
        Add = objNewMember
        objNewMember = Nothing

    End Function

    ''' <summary>
    ''' Count is typed Object, so Count + 1 or a comparison against it is resolved at run time.
    ''' </summary>
    Public Property Count() As Object
        Set(ByVal Value As Object)

        End Set
        Get
            Count = mCol.Count()
        End Get
    End Property

    Default Public Property Item(vntIndexKey As Object) As ClsMember
        Set(ByVal Value As ClsMember)
            'used when assigning an Object to the proeprty, on the left side of a Set statement.
            'Syntax: Set x.Item(xxx) = something
        End Set
        Get
            'used when referencing an element of the collection
            'Syntax: Set something = x.Item(xxx), or Print x.Item(xxx)
            Item = CType(mCol(vntIndexKey), ClsMember)
        End Get
    End Property

    ''' <summary>
    ''' After a Remove, later items move down one position while their Key fields keep the old
    ''' numbers. Positions and Keys no longer match.
    ''' </summary>
    Public Sub Remove(vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    ''' <summary>
    '''  Initialize local variable(s).
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class

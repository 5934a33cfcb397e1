Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Collection of ClsMember loaded from the local OLE DB database. Add stores items without a string
''' key, so Item and Remove take 1-based positions.
''' </summary>
Public Class ClsAccesMembers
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
    ''' Count of ClsAccesMembers
    ''' </summary>
    Public Property Count() As Integer
        Set(ByVal Value As Integer)

        End Set
        Get
            Count = mCol.Count()
        End Get
    End Property

    ''' <summary>
    ''' Gets one ClsMember element
    ''' </summary>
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
    '''  Remove one ClsMember Element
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

    ''' <summary>
    '''  Reads the members from the local database
    ''' </summary>
    Public Sub SubReadMembers()
        Try
            'Defining SQL connection
            Dim connString As String = BasDataTools.strProvider & "Data Source=" & BasCommonTools.strAppFolder & BasDataTools.strDatabase
            Using connOle = BasDataTools.CreateConnection(connString)
                connOle.Open()


                Dim drMembers As System.Data.IDataReader = BasDataTools.ExecuteReader("SELECT Callsign,Name,Reference,Pref,Suff FROM members", connOle)

                While drMembers.Read()
                    ' The new member's Key equals its 1-based position, so Item(Count) right after
                    ' Add is always the row just added.
                    Me.Add(Me.Count + 1)
                    Me.Item(Me.Count).Callsign = Trim(drMembers.GetString(0))
                    ' Name and Reference, the columns that may hold NULL, are checked for DBNull,
                    ' and an empty string stands in for it.
                    If drMembers.IsDBNull(1) Then
                        Me.Item(Me.Count).Name = ""
                    Else
                        Me.Item(Me.Count).Name = drMembers.GetString(1)
                    End If
                    Me.Item(Me.Count).Reference = If(drMembers.IsDBNull(2), "", drMembers.GetString(2))
                    Me.Item(Me.Count).Pref = drMembers.GetString(3)
                    ' GetInt16 needs a 16-bit column. Any other type throws and ends the load.
                    Me.Item(Me.Count).Suff = drMembers.GetInt16(4)
                End While
                drMembers.Close()
                connOle.Close()
            End Using

        Catch ex As Exception
            Dim strSub As String = System.Reflection.MethodInfo.GetCurrentMethod().Name
            BasLogTools.LogError(Err, "Error in metod " & strSub & ": " & ex.Message)
        End Try
    End Sub
End Class

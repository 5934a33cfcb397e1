Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Class for members
''' </summary>
Public Class ClsMembers
    ''' <summary>
    ''' Reads the member list from the server SQL database, then mirrors it into the local OLE DB
    ''' members table.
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

    Public Property Count() As Integer
        Set(ByVal Value As Integer)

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
    ''' Reads the members to register
    ''' </summary>
    Public Sub SubReadMembers()
        Using conn As New SqlConnection(BasDataTools.connectionStringSQL)
            Try

                'Defining SQL connection
                conn.Open()

                ' LOging
                Dim cmd As New SqlCommand("insert into logpage (Callsign) values (@Callsign)", conn)
                ' Each load first records the program name and Windows user in logpage. If that
                ' insert fails, no members are read.
                cmd.Parameters.AddWithValue("@Callsign", BasCommonTools.strProgamName & "/" & Environment.UserName)
                cmd.ExecuteNonQuery()

                Dim command As New SqlCommand("SELECT Callsign,Name,Reference,Pref,Suff FROM members", conn)
                Dim reader As SqlDataReader = command.ExecuteReader()

                While reader.Read()
                    Me.Add(Me.Count + 1)
                    Me.Item(Me.Count).Callsign = Trim(reader.GetString(0))
                    If reader.IsDBNull(1) Then
                        Me.Item(Me.Count).Name = ""
                    Else
                        Me.Item(Me.Count).Name = reader.GetString(1)
                    End If
                    Me.Item(Me.Count).Reference = reader.GetString(2)
                    Me.Item(Me.Count).Pref = reader.GetString(3)
                    Me.Item(Me.Count).Suff = reader.GetInt16(4)

                End While
                reader.Close()
                ' Only a complete read replaces the local table. After a failed one the members
                ' stored before stay.
                UpdateAccess()  ' Open Access connection and read all members to Access
            Catch ex As Exception
                Dim strSub As String = System.Reflection.MethodInfo.GetCurrentMethod().Name
                BasLogTools.LogError(Err, "Error in metod " & strSub & ": " & ex.Message)
            Finally
                conn.Close()
                'Closing SQL connection (for server version)

            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Subrutine insert data to Access database
    ''' </summary>
    Private Sub UpdateAccess()
        Try
            Using connection As New OleDbConnection(BasDataTools.strConnectCommand)
                connection.Open()
                ' STEP 1: DELETE ALL ROWS

                Dim deleteCommand As New OleDbCommand("DELETE FROM members", connection)
                ' The delete and the inserts share one transaction, committed after the last
                ' insert, so a failure partway leaves the table as it was.
                Dim deleteTransaction = connection.BeginTransaction()
                deleteCommand.Transaction = deleteTransaction
                deleteCommand.ExecuteNonQuery()

                ' STEP 2: INSERT Loop

                For i As Integer = 1 To Count
                    ' OLE DB parameters are positional for "?" placeholders. The names are
                    ' ignored, so the Add order must match the column list.
                    Dim commandInsert As New OleDbCommand("INSERT INTO members (Callsign, Reference, Name, Pref, Suff) VALUES (?, ?, ?, ?, ?)", connection, deleteTransaction)
                    commandInsert.Parameters.Add("@Callsign", OleDbType.VarChar).Value = Item(i).Callsign
                    commandInsert.Parameters.Add("@Reference", OleDbType.VarChar).Value = Item(i).Reference
                    ' Names are trimmed and passed through Cle. An empty result is stored as NULL,
                    ' which the readers turn back into "".
                    Dim strName As String = BasCommonTools.Cle(Trim(Item(i).Name))
                    If String.IsNullOrEmpty(strName) Then
                        commandInsert.Parameters.Add("@Name", OleDbType.VarChar).Value = DBNull.Value
                    Else
                        commandInsert.Parameters.Add("@Name", OleDbType.VarChar).Value = strName
                    End If

                    commandInsert.Parameters.Add("@Pref", OleDbType.VarChar).Value = Item(i).Pref
                    commandInsert.Parameters.Add("@Suff", OleDbType.Integer).Value = Item(i).Suff
                    commandInsert.ExecuteNonQuery()
                Next
                deleteTransaction.Commit()
                deleteTransaction.Dispose()

                ' Transaction
                Dim transaction = connection.BeginTransaction()
                Try
                    Dim commandDelete As New OleDbCommand("DELETE FROM preferences", connection, transaction)
                    commandDelete.ExecuteNonQuery()

                    ' Access SQL takes dates between # signs, so SQLPvm must return a date text
                    ' the database parses.
                    Dim strMutate As String = "INSERT INTO preferences (membersupdated) VALUES (#" & BasCommonTools.SQLPvm(BasNavy.MembersUpdatedOnServer) & "#)"
                    Dim commandAdd As New OleDbCommand(strMutate, connection, transaction)

                    commandAdd.ExecuteNonQuery()

                    ' Commit transaction if all commands succeed
                    transaction.Commit()
                Catch ex As Exception
                    ' Rollback transaction if any command fails
                    transaction.Rollback()
                    ' This failure is shown to the user and not rethrown. The member rows inserted
                    ' above stay.
                    MsgBox("Database update failed: " & ex.Message, MsgBoxStyle.Critical)
                Finally
                    ' Clean up
                    transaction.Dispose()
                End Try

            End Using

        Catch ex As Exception
            Dim strSub As String = System.Reflection.MethodInfo.GetCurrentMethod().Name
            BasLogTools.LogError(Err, "Error in metod " & strSub & ": " & ex.Message)
        End Try
    End Sub


End Class

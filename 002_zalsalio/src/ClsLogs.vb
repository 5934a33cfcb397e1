' Keeps an in-memory list of contest log entries (ClsStation) read from the SQL Server Logs table
' and writes single entries back. The constructor fills the list at once through SubReadLogs,
' which adds each row with Add(Count + 1) and then fills that entry through Item(Count). Because
' of this, an entry's Key matches its 1-based position until something is removed. SaveStationData
' takes one entry by position and replaces that station's row in Logs. Errors in either database
' path are logged and not rethrown, so callers never see an exception and may get a partial list.
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Class to read In the logs from remote
''' </summary>
Public Class ClsLogs
    Public Key As Integer
    ''' <summary>
    ''' A 1-based Microsoft.VisualBasic Collection of ClsStation objects in insertion order. Items
    ''' are added without a string key, so Item and Remove work by position.
    ''' </summary>
    Private mCol As New Collection

    ''' <summary>
    ''' Add ClsStation Object
    ''' </summary>
    Public Function Add(Key As Integer) As ClsStation


        ' create a new object
        Dim objNewMember As ClsStation
        ' Key is only a field on the station and is not used as a collection key. SubReadLogs
        ' passes Count + 1 so that it equals the new item's position.
        objNewMember = New ClsStation

        ' set the properties passed into the method
        objNewMember.Key = Key

        mCol.Add(objNewMember)

        ' return the object created
        Return objNewMember

    End Function

    ''' <summary>
    ''' Typed as Object and its setter ignores the assigned value. Expressions such as Me.Count + 1
    ''' depend on late-bound arithmetic on the returned Integer.
    ''' </summary>
    Public Property Count() As Object
        Set(ByVal Value As Object)

        End Set
        Get
        Count = mCol.Count()
        End Get
    End Property

    ''' <summary>
    ''' The setter discards its value, so entries can only be changed through the returned object.
    ''' The getter casts whatever the Collection holds at that position and throws for a position
    ''' outside 1..Count.
    ''' </summary>
    Default Public Property Item(vntIndexKey As Object) As ClsStation
        Set(ByVal Value As ClsStation)
            'used when assigning an Object to the proeprty, on the left side of a Set statement.
            'Syntax: Set x.Item(xxx) = something
        End Set
        Get
            'used when referencing an element of the collection
            'Syntax: Set something = x.Item(xxx), or Print x.Item(xxx)
            Item = CType( mCol(vntIndexKey), ClsStation )
        End Get
    End Property

    Public Sub Remove(vntIndexKey As Object)
        ' Removing an item shifts every later position down by one, so Key values no longer match
        ' positions after a removal.
        mCol.Remove(vntIndexKey)
    End Sub

    ''' <summary>
    ''' ItemIndex is the 1-based position of the entry to save. Every existing Logs row for strCall
    ''' is deleted before the entry is inserted. strCall can differ from the entry's own lCallsign,
    ''' which lets a row be stored under a new callsign.
    ''' </summary>
    Public Sub SaveStationData(ItemIndex As Integer, strCall As String)
        Cursor.Current = Cursors.WaitCursor
        Dim station = Item(ItemIndex)
        Try
            ' Insert log data
            Dim intHandAdded As Integer = 0
            ' A log whose file name is "Hands Added" is stored with lHandAdded = 1, and every
            ' other log gets 0.
            If (station.lFilename = "Hands Added") Then intHandAdded = 1
            ' The multiplier is floored at 1 and the product is a Long. For example, 120 points
            ' with 0 multipliers scores 120, and 120 points with 3 multipliers scores 360.
            Dim lngTotalScore As Long = station.lPoints * Math.Max(station.lMultiplayers, 1L)

            ' The cast needs CreateConnection to return a SqlConnection for this connection
            ' string. Any other type throws and lands in the Catch block.
            Using conn As SqlClient.SqlConnection = CType(BasDataTools.CreateConnection(BasDataTools.strConnectCommand), SqlClient.SqlConnection)
                conn.Open()

                ' The delete and the insert share one transaction. If the insert fails after the
                ' delete, nothing is committed and the station keeps its row; the error is logged.
                Dim transaction = conn.BeginTransaction()
                ' Removes every row with that callsign, so a station that had several rows ends up
                ' with exactly one.
                Dim sqlDeleteQuery As String = "DELETE FROM Logs WHERE lCallsign = @oldCall"
                Using sqlDeleteCommand As New SqlClient.SqlCommand(sqlDeleteQuery, conn)
                    ' SqlClient refuses to run a command on a connection with a pending
                    ' transaction unless the command is enlisted in it.
                    sqlDeleteCommand.Transaction = transaction
                    sqlDeleteCommand.Parameters.AddWithValue("@oldCall", strCall)
                    sqlDeleteCommand.ExecuteNonQuery()
                End Using

                'SQL Server version of command.
                Dim sqlInsertQuery As String = "INSERT INTO Logs (
                lContest, lCallsign, lOperator, lBand, lMode, lPower, lClass, 
                lAssisted, lReference, lOperators, lDuplicates, lName, lAddress, 
                lEmail, lFilename, lMultiplayers, lpoints, lScoretotal, lQsos, 
                lHandAdded, lCheckLog
            ) VALUES (
                @contest, @call, @oper, @band, @mode, @pwr, @class, 
                @assist, @ref, @opers, @dupes, @name, @addr, 
                @email, @file, @multi, @pts, @score, @qsos, 
                @hand, @check
            )"

                Using sqlInsertCommand As New SqlClient.SqlCommand(sqlInsertQuery, conn)
                    sqlInsertCommand.Transaction = transaction

                    With station
                        Dim params = sqlInsertCommand.Parameters
                        params.AddWithValue("@contest", .lContest)
                        params.AddWithValue("@call", .lCallsign)
                        params.AddWithValue("@oper", .lOperator)
                        params.AddWithValue("@band", .lBand)
                        params.AddWithValue("@mode", .lMode)
                        params.AddWithValue("@pwr", .lPower)
                        params.AddWithValue("@class", .lClass)
                        params.AddWithValue("@assist", .lAssisted)
                        params.AddWithValue("@ref", .lReference)
                        params.AddWithValue("@opers", .lOperators)
                        params.AddWithValue("@dupes", .lDuplicates)
                        params.AddWithValue("@name", .lName)
                        params.AddWithValue("@addr", .lAddress)
                        params.AddWithValue("@email", .lEmail)
                        params.AddWithValue("@file", .lFilename)
                        ' Uses the same floor of 1 as the score, so the stored multiplier and
                        ' lScoretotal agree.
                        params.AddWithValue("@multi", Math.Max(.lMultiplayers, 1L))
                        params.AddWithValue("@pts", .lPoints)
                        params.AddWithValue("@score", lngTotalScore)
                        params.AddWithValue("@qsos", .lQSos)
                        params.AddWithValue("@hand", intHandAdded)
                        params.AddWithValue("@check", .lCheckLog)
                        sqlInsertCommand.ExecuteNonQuery()
                    End With

                End Using
                transaction.Commit()
            End Using

        Catch ex As Exception
            Dim strSub As String = System.Reflection.MethodInfo.GetCurrentMethod().Name
            ' Err is the Visual Basic error object. The failure is only logged, so the caller
            ' cannot tell whether the save happened.
            BasLogTools.LogError(Err, "Error in method " & strSub & ": " & ex.Message)
        Finally
            ' Restores the normal cursor whether the save succeeds or fails.
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    '''  Initialize local variable(s).
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Every new ClsLogs queries the database as soon as it is built. If the read fails, the
        ' object holds whatever rows were added before the error.
        SubReadLogs()
    End Sub

    ''' <summary>
    ''' Reads the logs to register
    ''' </summary>
    Public Sub SubReadLogs()
        Try
            'Defining SQL connection
            Dim connSQL As System.Data.IDbConnection = BasDataTools.CreateConnection(BasDataTools.strConnectCommand)
            connSQL.Open()
            ' Sorting by callsign makes the list positions follow callsign order.
            Dim drLogs As System.Data.IDataReader = BasDataTools.ExecuteReader("SELECT * FROM Logs order by lCallsign", connSQL)

            While drLogs.Read()
                ' Add appends at position Count + 1, so Item(Count) is the station just added.
                Me.Add(Me.Count + 1)
                With Me.Item(Me.Count)
                    .lCallsign = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lCallsign")
                    .lAddress = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lAddress")
                    .lAssisted = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lAssisted")
                    .lBand = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lBand")
                    .lClass = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lClass")
                    .lOperator = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lOperator")
                    ' The contest name is always set to "NAVAL", whatever the row holds.
                    .lContest = "NAVAL"
                    .lName = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lname")
                    .lDuplicates = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lDuplicates")
                    .lOperators = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lOperators")
                    .lPower = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lPower")
                    .lMode = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lMode")
                    .lPoints = BasDataTools.GetValueOrDefault(Of Integer)(drLogs, "lPoints")
                    .lMultiplayers = BasDataTools.GetValueOrDefault(Of Integer)(drLogs, "lMultiplayers")
                    .lReference = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lReference")
                    .lQSos = BasDataTools.GetValueOrDefault(Of Integer)(drLogs, "lQSos")
                    .lEmail = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lEmail")
                    .lFilename = BasDataTools.GetValueOrDefault(Of String)(drLogs, "lFilename")
                    .lCheckLog = BasDataTools.GetValueOrDefault(Of Integer)(drLogs, "lCheckLog")
                End With
            End While
            connSQL.Close()
        Catch ex As Exception
            Dim strSub As String = System.Reflection.MethodInfo.GetCurrentMethod().Name
            ' The message goes to the console as well as to the error log.
            Console.WriteLine("Error in metod " & strSub & ": " & ex.Message)
            BasLogTools.LogError(Err, "Error in metod " & strSub & ": " & ex.Message)
        End Try
    End Sub

End Class

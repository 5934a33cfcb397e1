' Runs the logger form's menu commands, QSO grid clicks and member lookups against the database.
' Clearing the log, opening a Cabrillo or ADIF log and deleting a grid row all call SubMakeBackup
' before changing the qsos table, then SubRefreshAll to redraw. A callsign typed in TextBox1 or
' TextBox10 is looked up through FcnReferenceListFromCall, which refills the shared colref and
' str1stRef or str2stRef. The field lngEditMode carries the Id of the QSO being edited or deleted
' between the grid handlers, Button3 and the rest of the form. Cabrillo import goes through
' SubReadCabrilloToLoggerX, which has SubReadCabrilloToLoggerY build and save a ClsStation and
' then copies its header fields into the station text boxes.
Imports System.IO
Imports System.Data.OleDb
Imports System.Reflection

Partial Public Class FrmLogo
    Inherits System.Windows.Forms.Form

    ''------------------------------------------------------------------------------------------------
    '' delete all records in database -button
    ''------------------------------------------------------------------------------------------------
    Private Sub EmptyLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EmptyLogToolStripMenuItem.Click

        Dim answer As DialogResult = MsgBox("Warning: Deleting all records from the 'qsos' table. Proceed?",
                                            MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Deleting All")

        If answer = DialogResult.Yes Then
            ' The backup is made before the DELETE so the cleared log can still be brought back
            ' through Restore Backup. This call passes False, while the explicit Create Backup
            ' menu passes True.
            SubMakeBackup(False)
            UpdateWithSQL("DELETE FROM qsos", False)
            SubRefreshAll()
            ' An empty log restarts outgoing message numbering at 0. SubChangeLog instead sets it
            ' to one above the largest number found in the imported log.
            Parameters.parLatestMsgOut = 0

            MsgBox("Records deleted successfully.", MsgBoxStyle.Information, "Ready")
        Else
            MsgBox("Deletion operation canceled.", MsgBoxStyle.Information, "Canceled")
        End If

    End Sub

    ''' <summary>
    ''' Tab or Enter moves on to the second station's callsign only once TextBox2 holds a message;
    ''' with an empty message, focus stays here.
    ''' </summary>
    Private Sub TextBox2_KeyPress(sender As Object,
                              e As KeyPressEventArgs) Handles TextBox2.KeyPress

        ' Asc gives the character code, and Keys.Tab (9) and Keys.Enter (13) equal the codes of
        ' the tab and carriage-return characters.
        Select Case Asc(e.KeyChar)
            Case Keys.Tab, Keys.Enter
                If TextBox2.Text <> "" Then
                    TextBox10.Focus()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Shows version, bitness, contact details, strProvider and a gift line in one information box,
    ''' then calls WriteTrace once the modal box is closed.
    ''' </summary>
    Private Sub ToolStripStatusLabel1_Click(sender As Object,
                                            e As EventArgs) Handles ToolStripStatusLabel1.Click

        Dim email As String = "contact@swl-logger.example"
        Dim website As String = "https://www.swl-logger.example/naval.html"
        Dim strMyVersion As String

        If Bln64bit Then
            strMyVersion = My.Application.Info.Version.ToString & vbTab & "64-bit version"
        Else
            strMyVersion = My.Application.Info.Version.ToString & vbTab & "32-bit version"
        End If

        Dim donateInfo As String = "The program is a gift from XX9ABC"
        ' {1} is vbCrLf and a literal vbCrLf follows it, so every item except the last ends with
        ' two line breaks, leaving a blank line between items: "Version: x", blank, "Email: y",
        ' and so on.
        Dim message As String = String.Format("Version: {0}{1}" & vbCrLf & "Email: {2}{1}" & vbCrLf & "Website: {3}{1}" & vbCrLf & "{4}{1}" & vbCrLf & "{5}",
                                          strMyVersion,
                                          vbCrLf,
                                          email,
                                          website,
                                          strProvider,
                                         donateInfo)

        MessageBox.Show(message,
                        "Naval Contest Logger",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information)
        WriteTrace()

    End Sub

    ''' <summary>
    ''' Looks up the first station's callsign with the default intStation 0, which fills str1stRef.
    ''' Any exception is swallowed, so the panel keeps its previous text.
    ''' </summary>
    Private Sub SetMemberStatus()
        Dim strMsg As String

        Try
            strMsg = FcnReferenceListFromCall(TextBox1.Text)

            If strMsg <> "" Then
                ' For a callsign "ABC1" the title reads "ABC1:s Member Statistic", and Label37
                ' lists its references one per line.
                GroupBox2.Text = TextBox1.Text & ":s Member Statistic"
                Label37.Text = strMsg
            Else
                ' An empty result covers no matching member, a callsign under three characters and
                ' a lookup error. In each case the first message box is cleared and the panel
                ' shows N/A.
                TextBox2.Text = ""
                GroupBox2.Text = "Member Statistic"
                Label37.Text = "N/A"
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Second-station twin of SetMemberStatus. It uses TextBox10, passes intStation 1 so str2stRef
    ''' is filled, and clears TextBox3 when nothing is found.
    ''' </summary>
    Private Sub SetMemberStatus1()
        Dim strMsg As String

        Try
            strMsg = FcnReferenceListFromCall(TextBox10.Text, 1)

            If strMsg <> "" Then
                GroupBox3.Text = TextBox10.Text & ":s Member Statistic"
                Label15.Text = strMsg
            Else
                TextBox3.Text = ""
                GroupBox3.Text = "Member Statistic"
                Label15.Text = "N/A"
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Tab always jumps to the second callsign. Enter first visits TextBox2 if its message is
    ''' empty.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object,
                                  e As KeyPressEventArgs) Handles TextBox1.KeyPress

        Select Case Asc(e.KeyChar)

            Case Keys.Tab
                TextBox10.Focus()
            Case Keys.Enter
                If TextBox2.Text = "" Then
                    TextBox2.Focus()
                Else
                    TextBox10.Focus()
                End If

            ' Backspace (code 8) clears the first message on every erased character, so a message
            ' never stays paired with an edited callsign.
            Case Keys.Back
                TextBox2.Text = ""

        End Select

    End Sub

    ''' <summary>
    ''' Clears both callsigns and both messages and leaves edit mode with lngEditMode 0. It
    ''' refreshes the grid list, then puts default reports back.
    ''' </summary>
    Private Sub Button3_Click(sender As Object,
                                  e As EventArgs) Handles Button3.Click
        blnStay = False

        TextBox1.Text = ""
        TextBox10.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox1.Focus()
        lngEditMode = 0

        ListGridViewing()

        TextBox1.Focus()
        ' CW gets the three-digit report 599. Any other mode text gets 59.
        If CboMode.Text = "CW" Then
            CboSent.Text = "599"
            CboRec.Text = "599"
        Else
            CboSent.Text = "59"
            CboRec.Text = "59"
        End If

    End Sub

    Private Sub CreateBackupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CreateBackupToolStripMenuItem.Click
        SubMakeBackup(True)
    End Sub

    ''' <summary>
    ''' Until the operator's own callsign in TextBox4 is filled, any tab other than index 1 is
    ''' forced back to tab 1. Setting SelectedIndex here raises this event again, but the index is
    ''' then 1, so the message does not repeat.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object,
                                                 e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Me.SuspendLayout()

        If TextBox4.Text = "" And TabControl1.SelectedIndex <> 1 Then
            TabControl1.SelectedIndex = 1
            MsgBox("Please enter your callsign to proceed",
                       MsgBoxStyle.Critical, "Callsign Needed")
        End If

        Me.ResumeLayout(True)

    End Sub

    ''' <summary>
    ''' Returns every Reference of the members rows matching the callsign, each followed by CRLF. It
    ''' returns "" for a blank callsign, one under three characters, no match or any error. It also
    ''' rebuilds colref and sets str1stRef (intStation 0) or str2stRef (any other value).
    ''' </summary>
    Function FcnReferenceListFromCall(ByVal strCallsign As String,
                                      Optional intStation As Integer = 0) As String
        Try
            ' A short or blank callsign returns before colref or either reference string is reset.
            If Trim(strCallsign) = "" Or Len(strCallsign) < 3 Then Return ""

            Dim strReferences As String

            ' colref is rebuilt on each lookup, so it holds only this callsign's references,
            ' without line breaks.
            colref = Nothing
            colref = New Collection

            ' intStation = 0 fills str1stRef and any other value fills str2stRef. Only the chosen
            ' one is reset.
            If intStation = 0 Then
                str1stRef = ""
            Else
                str2stRef = ""
            End If

            strReferences = ""

            Dim objReader As OleDbDataReader
            Dim condbAll As IDbConnection = CreateConnection(strConnectCommand)
            condbAll.Open()
            ' Each apostrophe is doubled so a callsign containing ' stays inside the SQL string
            ' literal.
            objReader = ExecuteReader("SELECT * FROM members where Callsign='" & strCallsign.Replace("'", "''") & "'", condbAll)

            While objReader.Read
                strReferences &= GetValueOrDefault(Of String)(objReader, "Reference")

                If intStation = 0 Then
                    ' strReferences is captured before its line break is appended, so this holds the
                    ' first reference alone. Rows "123" and "456" return "123"+CRLF+"456"+CRLF
                    ' with "123" as first reference.
                    If str1stRef = "" Then str1stRef = strReferences
                    strReferences &= vbCrLf
                Else
                    If str2stRef = "" Then str2stRef = strReferences
                    strReferences &= vbCrLf
                End If

                colref.Add(GetValueOrDefault(Of String)(objReader, "Reference"))

            End While
            ' The reader is closed before its connection.
            objReader.Close()
            condbAll.Close()

            ' FcnFirstMessageSWL is asked only when a reference was found. A non-empty answer
            ' replaces the stored first reference, while the returned list still holds the
            ' references.
            If intStation = 0 Then
                If str1stRef <> "" Then
                    Dim strMsg As String = FcnFirstMessageSWL(strCallsign)
                    If strMsg <> "" Then
                        str1stRef = strMsg
                    End If

                End If
            Else
                If str2stRef <> "" Then
                    Dim strMsg As String = FcnFirstMessageSWL(strCallsign)
                    If strMsg <> "" Then
                        str2stRef = strMsg
                    End If
                End If
            End If

            Return strReferences
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Opens Explorer on the folder of the running executable.
    ''' </summary>
    Private Sub OpenFolderToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles OpenFolderToolStripMenuItem1.Click

        Dim appPath As String = System.Windows.Forms.Application.ExecutablePath
        Dim folderPath As String = System.IO.Path.GetDirectoryName(appPath)

        Process.Start("explorer.exe", folderPath)
    End Sub

    Private Sub UpdateMemberlistToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdateMemberlistToolStripMenuItem.Click
        ' strProgamName carries the operator's callsign from TextBox4 before the member list is
        ' updated.
        strProgamName = "Naval Logger " & TextBox4.Text

        SubUpdateMemberlist()

    End Sub

    ''' <summary>
    ''' Copies every grid row to the clipboard by switching to multi-select full-row mode and
    ''' selecting all. Afterwards it drops back to single selection with row 0 selected; row 0
    ''' exists whenever any cell was selected. SelectionMode stays FullRowSelect afterwards.
    ''' </summary>
    Private Sub CopyQsoTableToClipboardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyQsoTableToClipboardToolStripMenuItem.Click
        With Me.DataGridView1
            .MultiSelect = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .SelectAll()

            If .SelectedCells.Count > 0 Then
                Clipboard.SetDataObject(.GetClipboardContent())
                .ClearSelection()
                .MultiSelect = False
                .Rows(0).Selected = True

                MessageBox.Show("Table copied to Clipboard")
            Else
                .MultiSelect = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' lType 0 opens a Cabrillo log and any other value opens ADIF. Cancelling the dialog leaves
    ''' the current log untouched. After a file is chosen, the order is backup, empty qsos, import,
    ''' renumber, refresh.
    ''' </summary>
    Sub SubChangeLog(lType As Integer)
        Dim ofd As New OpenFileDialog()

        ofd.InitialDirectory = strAppFolder

        If lType = 0 Then
            ofd.Filter = "Cabrillo logs (*.cbr)|*.cbr|All files (*.*)|*.*"
        Else
            ofd.Filter = "ADIF logs (*.adi)|*.adi|All files (*.*)|*.*"
        End If

        If ofd.ShowDialog() = DialogResult.OK Then

            Dim selectedFile As String = ofd.FileName

            SubMakeBackup(False)

            UpdateWithSQL("DELETE FROM qsos", False)

            If lType = 0 Then
                SubReadCabrilloToLoggerX(selectedFile)
            Else
                SubReadAdifToLogger(selectedFile)
            End If

            ' If the largest outgoing message number in the imported log is 41, the next one sent
            ' becomes 42.
            Parameters.parLatestMsgOut = CInt(FcnFindBiggerstMsgOut() + 1)
            SubRefreshAll()
        End If
    End Sub

    Private Sub OpenNewCabrilloLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenNewCabrilloLogToolStripMenuItem.Click
        SubChangeLog(0)
    End Sub

    ''' <summary>
    ''' Builds a fresh station from the file, then copies callsign, reference, name, address and
    ''' email into TextBox4, 5, 6, 7 and 9. Y catches its own errors, so whatever parsing reached is
    ''' still copied.
    ''' </summary>
    Private Sub SubReadCabrilloToLoggerX(strFilename As String)

        Cursor.Current = Cursors.WaitCursor

        Dim station As ClsStation = New ClsStation

        SubReadCabrilloToLoggerY(station, strFilename)

        TextBox4.Text = station.lCallsign
        TextBox5.Text = station.lReference
        TextBox6.Text = station.lName
        TextBox7.Text = station.lAddress
        TextBox9.Text = station.lEmail

        station = Nothing

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Reads "KEY: value" Cabrillo lines into the station header and adds one QSO per QSO line,
    ''' then stores the filename and saves. Any exception is logged and shown, and because the save
    ''' sits in the same Try, nothing is saved. The cursor is reset in Finally.
    ''' </summary>
    Sub SubReadCabrilloToLoggerY(station As ClsStation, strFilename As String)

        Cursor.Current = Cursors.WaitCursor

        Try

            Using sr As System.IO.StreamReader = New System.IO.StreamReader(strFilename)

                With station
                    While sr.EndOfStream = False
                        Dim strData As String = sr.ReadLine ' Read String data from the line (row).
                        If Len(Trim(strData)) > 0 Then

                            ' Removing "SOAPBOX:" turns "SOAPBOX: NAME: x" into " NAME: x", so a
                            ' header line inside a soapbox is still read by its own key.
                            strData = strData.Replace("SOAPBOX:", "")

                            ' Only strParts(1) is used later, so any text after a second colon on
                            ' a line is dropped.
                            Dim strParts() As String = strData.Split(":"c)  ' Split the data using your delimiter(s) (comma, space, period, etc.). You can have as many as u need.
                            ColLineData = Nothing
                            ColLineData = New Collection

                            Dim strKey As String = Trim(UCase(strParts(0)))

                            ' CATEGORY and every key containing CLASS map to CLASS. Every key
                            ' containing ADDRESS, such as ADDRESS-CITY, maps to ADDRESS.
                            If strKey = "CATEGORY" Then
                                strKey = "CLASS"
                            End If

                            If strKey.Contains("ADDRESS") Then
                                strKey = "ADDRESS"
                            End If

                            If strKey.Contains("CLASS") Then
                                strKey = "CLASS"
                            End If

                            ' Apart from CONTEST, every case reads strParts(1). A matching key
                            ' line with no colon throws and ends the import.
                            Select Case strKey

                                Case "CONTEST"
                                    ' The file's CONTEST value is not read; the contest is always
                                    ' set to NAVAL, and any CLASS line always sets class D.
                                    .lContest = "NAVAL"
                                Case "CALLSIGN"
                                    .lCallsign = Trim(strParts(1))
                                Case "MEMBER-NRO"
                                    .lReference = Trim(strParts(1))
                                Case "CLASS"
                                    .lClass = "D"
                                Case "DUPLICATES"
                                    .lDuplicates = Trim(strParts(1))
                                Case "OPERATORS"
                                    .lOperators = Trim(strParts(1))
                                Case "NAME"
                                    .lName = Trim(strParts(1))
                                Case "ADDRESS"
                                    ' Each address line is appended with its own CRLF, so a
                                    ' multi-line address builds up in file order.
                                    .lAddress = .lAddress & Trim(strParts(1)) & vbCrLf
                                Case "EMAIL", "E-MAIL"
                                    .lEmail = Trim(strParts(1))
                                Case "QSO"

                                    ' Tabs become spaces and runs of whitespace shrink to one, so
                                    ' the Split below yields no empty tokens.
                                    strParts(1) = System.Text.RegularExpressions.Regex.Replace(strParts(1).Replace(vbTab, " "), "\s+", " ").Trim
                                    Dim arrElement() As String = Trim((strParts(1))).Split(" "c)
                                    Dim intLastIndex As Integer = UBound(arrElement)

                                    ' Applies only with 11 or more tokens (UBound 10 or more). A
                                    ' "1" or "10" at index 5 is removed, then index 6 of the
                                    ' shortened list is checked the same way. Twelve tokens with
                                    ' "1" at index 5 become eleven.
                                    If Not intLastIndex < 10 Then
                                        Dim chosenList As List(Of String) = arrElement.ToList()

                                        ' Poistetaan Not:
                                        If chosenList.Count > 5 AndAlso (chosenList(5) = "1" OrElse chosenList(5) = "10") Then
                                            chosenList.RemoveAt(5)
                                            arrElement = chosenList.ToArray()
                                        End If

                                        ' Poistetaan Band Not:
                                        If chosenList.Count > 6 AndAlso (chosenList(6) = "1" OrElse chosenList(6) = "10") Then
                                            chosenList.RemoveAt(6)
                                            arrElement = chosenList.ToArray()
                                        End If
                                    End If

                                    Dim intCounter As Integer

                                    ' ColLineData keeps at most 11 non-empty tokens and is
                                    ' 1-based. Tokens 1 to 10 are band, mode, date, time, station,
                                    ' sent report, outgoing message, callsign, received report and
                                    ' incoming message.
                                    For intCounter = 0 To UBound(arrElement)
                                        If Trim(arrElement(intCounter)) <> "" Then
                                            If ColLineData.Count < 11 Then
                                                ColLineData.Add(Trim(arrElement(intCounter)))
                                            End If
                                        End If
                                    Next

                                    ' Each field below is written to .Item(.Count), the entry at
                                    ' the count reached after this .Add.
                                    .Add(.Count + 1)

                                    .Item(.Count).BandX(ColLineData(1))
                                    .Item(.Count).ModeX(ColLineData(2))
                                    .Item(.Count).qWdate = ColLineData(3)
                                    .Item(.Count).qUtc = ColLineData(4)

                                    ' The raw date and time strings are kept in qWdate and qUtc,
                                    ' and ConDate combines them into qDate.
                                    .Item(.Count).qDate = ConDate(ColLineData(3), ColLineData(4))
                                    .Item(.Count).qStation = ColLineData(5)
                                    .Item(.Count).qLogKey = .lCallsign
                                    .Item(.Count).qSnd = ColLineData(6)
                                    .Item(.Count).qMessageOut = ColLineData(7)
                                    .Item(.Count).qCallsign = ColLineData(8)
                                    .Item(.Count).qRvd = ColLineData(9)

                                    ' The incoming message is optional. A QSO line with fewer than
                                    ' nine tokens throws at an earlier index and ends the import.
                                    If ColLineData.Count > 9 Then
                                        .Item(.Count).qMessageIn = ColLineData(10)
                                    End If

                            End Select

                        End If
                    End While

                    ' Trailing commas and spaces are cut, then each remaining comma becomes a line
                    ' break, so "Street 1, Town" becomes two lines.
                    .lAddress = .lAddress.TrimEnd(","c, " "c)
                    .lAddress = .lAddress.Replace(",", Environment.NewLine)
                End With

                sr.Close()
            End Using

            station.lFilename = strFilename

            ' The save runs only when the whole file was read without an exception.
            station.SubSaveLogtoLoggerSwl()

        Catch ex As Exception
            Dim currentMethod As String = MethodBase.GetCurrentMethod().Name

            LogError(Err, "Error in metod " & currentMethod & ": " & ex.Message)
            MsgBox(ex.Message)

        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub RestoreBackupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RestoreBackupToolStripMenuItem.Click
        Dim openFileDialog As New OpenFileDialog()

        ' The file filter follows the current database's extension, so only the same Access format
        ' is offered.
        If strDatabase.EndsWith(".mdb") Then
            openFileDialog.Filter = "Access-databases (*.mdb)|*.mdb"
        Else
            openFileDialog.Filter = "Access-databases (*.accdb)|*.accdb"
        End If

        If openFileDialog.ShowDialog() = DialogResult.OK Then
            Dim strSelectedBackupPath As String = openFileDialog.FileName

            ' The restore target is strDatabase inside strAppFolder.
            Dim strCurrentDbPath As String = strAppFolder & strDatabase

            ' The full paths are compared without regard to case, as Windows names files.
            If String.Equals(Path.GetFullPath(strSelectedBackupPath), Path.GetFullPath(strCurrentDbPath), StringComparison.OrdinalIgnoreCase) Then
                MessageBox.Show("You can't restore the database over itself.", "Fail")
                Return
            End If

            Try
                ' The backup is copied over the current file, which stays as it was if the copy
                ' fails; then the backup is taken away from its folder, as a move would.
                File.Copy(strSelectedBackupPath, strCurrentDbPath, True)
                File.Delete(strSelectedBackupPath)

                ' The grid and counters are redrawn from the restored file.
                SubRefreshAll()

                MessageBox.Show("Database restored succesfully.", "Ready")
            Catch ex As Exception
                MessageBox.Show("Restoring failed: " & ex.Message, "Fail")
            End Try
        End If
    End Sub


    Private Sub HelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuItem.Click

        ' Opens the online instructions in the default browser.
        Process.Start("https://www.swl-logger.example/navalloggerswlinstructions.htm")

    End Sub

    ''' <summary>
    ''' Offers a member-list update when the newest membersupdated date in preferences is older than
    ''' MembersUpdatedOnServer, or when no members are loaded. Errors are written to the console and
    ''' the error log, and no dialog is shown.
    ''' </summary>
    Private Sub SubChkMembersUpdated()
        Dim strSQL As String

        strSQL = "Select top 1 membersupdated From preferences order by membersupdated Desc"

        Try

            If (FcnGetValue(Of Date)(strSQL) < MembersUpdatedOnServer) Or Members.Count = 0 Then
                LogError(Err, "MemberUpdate " & FcnGetValue(Of Date)(strSQL) & "<" & MembersUpdatedOnServer &
                         "/" & Members.Count)
                Dim answer As Integer
                answer = MsgBox("Memberlist needs updating!",
                MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Update Memberlist")
                If answer = vbYes Then SubUpdateMemberlist()
            End If

        Catch ex As Exception
            Dim currentMethod As String = MethodBase.GetCurrentMethod().Name

            Console.WriteLine("Error In metod " & currentMethod & ": " & ex.Message)

            LogError(Err, "Error in metod " & currentMethod & ": " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' ClsMembers reads first; only then is Members replaced by a new ClsAccesMembers and loaded.
    ''' </summary>
    Private Sub SubUpdateMemberlist()

        Cursor.Current = Cursors.WaitCursor

        Dim member As New ClsMembers
        member.SubReadMembers()
        Members = Nothing : Members = New ClsAccesMembers : Members.SubReadMembers()

        MsgBox("Updated successfull!" & vbLf, MsgBoxStyle.Information, "Update")
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Row index of the last mouse-up in the grid. It is set before the negative-index check, so a
    ''' header row stores -1.
    ''' </summary>
    Public selectedRowIndex As Integer

    ''' <summary>
    ''' A right click on a data row offers to delete that QSO by its Id after a backup. Left and
    ''' middle clicks only record the row index. Errors are logged, not shown.
    ''' </summary>
    Private Sub DataGridView1_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseUp

        Try

            Dim selectedCellRow = DataGridView1.Rows(e.RowIndex)

            Dim strStation As String = CStr(selectedCellRow.Cells("Station 1").Value)
            selectedRowIndex = e.RowIndex

            If selectedRowIndex < 0 Then Exit Sub

            ' lngEditMode holds the Id of the row being edited; Button3 resets it to 0 for a new
            ' entry. Only the right button (delete) takes the clicked row's Id; a left click leaves
            ' edit mode as it was.
            If e.Button = MouseButtons.Right Then lngEditMode = CLng(selectedCellRow.Cells("Id").Value)

            ' With no Id in edit mode, a left click exits here. A left click while a row is being
            ' edited falls through to the empty Left case.
            If lngEditMode <= 0 Then Exit Sub

            Select Case e.Button

                Case MouseButtons.Right

                    Dim answer As DialogResult = MsgBox("Warning: Deleting this " & strStation & " qso from the 'qsos' table. " &
                                            "Proceed?",
                                            MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Deleting Qso")

                    If answer = DialogResult.Yes Then
                        SubMakeBackup(False)
                        ' lngEditMode is a Long, so the concatenated SQL holds only digits.
                        UpdateWithSQL("DELETE FROM qsos where id=" & lngEditMode, False)

                        MsgBox("Record deleted successfully.", MsgBoxStyle.Information, "Ready")
                    Else
                        MsgBox("Deletion operation canceled.", MsgBoxStyle.Information, "Canceled")
                    End If
                    ' Edit mode is reset whether or not the row was deleted, so the next entry is
                    ' not tied to that row.
                    lngEditMode = 0
                    SubRefreshAll()

                Case MouseButtons.Middle

                Case MouseButtons.Left

            End Select

        Catch ex As Exception
            LogError(Err, "Error: " & ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the double-clicked QSO into the entry fields and sets lngEditMode to its Id, so later
    ''' saves address that row.
    ''' </summary>
    Private Sub DataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' A double-click on the column header gives row index -1.
        If e.RowIndex < 0 Then Exit Sub
        Dim selectedCellRow = DataGridView1.Rows(e.RowIndex)

        lngEditMode = CLng(selectedCellRow.Cells("Id").Value)

        If lngEditMode <= 0 Then Exit Sub

        ' ChkRealTime is cleared before the row's date is placed in DateTimePicker1.
        ChkRealTime.Checked = False
        DateTimePicker1.Value = CDate(selectedCellRow.Cells("Date").Value)
        CboMode.Text = CStr(selectedCellRow.Cells("Mode").Value)
        CboBand.Text = CStr(selectedCellRow.Cells("Band").Value)
        CboSent.Text = CStr(selectedCellRow.Cells("Report1").Value)
        CboRec.Text = CStr(selectedCellRow.Cells("Report2").Value)
        TextBox1.Text = CStr(selectedCellRow.Cells("Station 1").Value)
        TextBox10.Text = CStr(selectedCellRow.Cells("Station 2").Value)
        TextBox2.Text = CStr(selectedCellRow.Cells("Msg1").Value)
        TextBox3.Text = CStr(selectedCellRow.Cells("Msg2").Value)

    End Sub

    ''' <summary>
    ''' Maps a class letter to its description. Any other text, including a lower-case "d", is
    ''' returned unchanged.
    ''' </summary>
    Private Function fcnClassInfo(strLetter As String) As String
        Select Case strLetter
            Case "A"
                Return "Class A =  Naval stations all band mixed mode (single op)"
            Case "B"
                Return "Class B =  Naval stations single band mixed mode (single op)"
            Case "C"
                Return "Class C =  Naval stations all band single mode (single op)"
            Case "D"
                Return "Class D =  All band mixed mode SWL"
            Case "E"
                Return "Class E =  Naval stations all band mixed mode (multi op)"
            Case "F"
                Return "Class F =  Non Naval Station"
            Case Else
                Return strLetter
        End Select

    End Function

    Private Sub CboBand_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboBand.SelectedIndexChanged
        ' Picking a band returns focus to the first callsign for the next entry.
        TextBox1.Focus()
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged

        ' Toggling CheckBox1 rebuilds the grid listing.
        ListGridViewing()

    End Sub

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Const EM_SETMARGINS As Integer = &HD3

    ''' <summary>
    ''' Sends EM_SETMARGINS with wParam 1 and marginPx as lParam to the combo box's window. Reading
    ''' cb.Handle creates that window if it does not exist yet.
    ''' </summary>
    Private Sub SetComboBoxMargin(cb As ComboBox, marginPx As Integer)
        SendMessage(cb.Handle, EM_SETMARGINS, 1, marginPx)
    End Sub


    Private Sub FrmLogo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

End Class

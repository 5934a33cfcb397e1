Imports System.Reflection
Imports zalsalio

''' <summary>
''' Starts Naval Logger as a first start does: no database, no backups, no written logs in the
''' program folder, and the contest server's database only where the test asks for it (else the
''' program runs offline). The window is shown so buttons take clicks; its timer is stopped so
''' the first-tick member prompt comes only where a test asks for it.
''' </summary>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
    Protected Frm As FrmLogo
    Private dtmQso As Date = Date.UtcNow.AddHours(-1)

    Protected Sub New(Optional ByVal blnServer As Boolean = False)
        ' The program's folder as the exe has it; the runner's base directory lacks the final "/".
        strAppFolder = Folder
        Environment.CurrentDirectory = Folder
        For Each pattern In {"*.mdb", "*.cbr", "*.adi", "*.log"}
            For Each f In Directory.GetFiles(Folder, pattern)
                File.Delete(f)
            Next
        Next
        SetServer(blnServer)
        Parameters = New ClsParameters
        Frm = New FrmLogo()
        Frm.Timer1.Stop()
        Frm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Frm.Dispose()
    End Sub

    ''' <summary>
    ''' Saves the station parameters on the parameters tab, then goes to the logging tab.
    ''' </summary>
    Protected Sub SaveStation(ByVal strCall As String, Optional ByVal strMemberNro As String = "")
        Frm.TabControl1.SelectedIndex = 1
        Frm.TextBox4.Text = strCall
        Frm.TextBox5.Text = strMemberNro
        Frm.TextBox6.Text = "John Smith"
        Frm.TextBox9.Text = "john@example.com"
        Using New Dialogs()
            Frm.Button2.PerformClick()
        End Using
        Frm.TabControl1.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Types a QSO a minute after the one before and presses Save; returns the message boxes
    ''' it showed.
    ''' </summary>
    Protected Function LogQso(ByVal strCall As String, ByVal strMsgIn As String, Optional ByVal strBand As String = "80", Optional ByVal strMode As String = "CW") As List(Of String)
        dtmQso = dtmQso.AddMinutes(1)
        Frm.DateTimePicker1.Value = dtmQso
        Frm.CboBand.Text = strBand
        Frm.CboMode.Text = strMode
        Frm.TextBox1.Text = strCall
        Frm.TextBox2.Text = strMsgIn
        Using d As New Dialogs()
            Frm.Button1.PerformClick()
            Return d.Shown
        End Using
    End Function

    Protected Shared Function Count(ByVal strWhere As String) As Long
        Return FcnGetValue(Of Long)("SELECT COUNT(*) FROM qsos WHERE " & strWhere)
    End Function

    ''' <summary>
    ''' Raises a control's protected On... method, as the user's key or mouse would.
    ''' </summary>
    Protected Shared Sub Raise(ByVal ctrl As Control, ByVal strMethod As String, ByVal e As EventArgs)
        ctrl.GetType().GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(ctrl, {e})
    End Sub

    Protected Shared Function Typed(ByVal ctrl As Control, ByVal ch As Char) As Boolean
        Dim e As New KeyPressEventArgs(ch)
        Raise(ctrl, "OnKeyPress", e)
        Return e.Handled
    End Function

    Protected Sub ClickRow(ByVal intRow As Integer, ByVal button As MouseButtons)
        Raise(Frm.DataGridView1, "OnCellMouseUp", New DataGridViewCellMouseEventArgs(1, intRow, 5, 5, New MouseEventArgs(button, 1, 5, 5, 0)))
    End Sub

    ''' <summary>
    ''' Runs a menu item that opens a file dialog, choosing strFile in it as a user would.
    ''' </summary>
    Protected Shared Function ChooseFile(ByVal item As ToolStripMenuItem, ByVal strFile As String, ParamArray answers As DialogResult()) As List(Of String)
        Using d As New Dialogs(answers), chooser As New Timer With {.Interval = 50}
            AddHandler chooser.Tick, Sub()
                                         For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                                             If form.GetType().Name = "DialogForm" AndAlso form.Visible Then
                                                 Dim dialog = form.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
                                                 Dim fields = GetType(FileDialog)
                                                 CType(fields.GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), ComboBox).Text = strFile
                                                 CType(fields.GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), Button).PerformClick()
                                             End If
                                         Next
                                     End Sub
            chooser.Start()
            item.PerformClick()
            Return d.Shown
        End Using
    End Function

End Class

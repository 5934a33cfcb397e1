Imports System.Reflection
Imports zalsalio

''' <summary>
''' Starts Naval Logger SWL as a first start does: no database, backups, logs or Cabrillo files in
''' the program folder, and the contest server's database only where the test asks for it.
''' The window is shown so buttons take clicks; its timer is stopped so the first-tick member
''' prompt comes only where a test asks for it.
''' </summary>
Public MustInherit Class SwlTest
    Implements IDisposable

    Protected Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
    Protected Frm As FrmLogo
    Private dtmQso As Date = New Date(2026, 12, 5, 10, 0, 0)

    Protected Sub New(Optional ByVal blnServer As Boolean = False)
        strAppFolder = Folder
        ' Backups are written to the current folder, the exe's folder when started from there.
        Environment.CurrentDirectory = Folder
        For Each pattern In {"*.mdb", "*.cbr", "*.log"}
            For Each f In Directory.GetFiles(Folder, pattern)
                File.Delete(f)
            Next
        Next
        SetServer(blnServer)
        Parameters = New ClsParameters
        Start()
    End Sub

    Protected Sub Start()
        Frm = New FrmLogo()
        Frm.Timer1.Stop()
        Frm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Frm.Dispose()
    End Sub

    Protected Sub SaveStation(ByVal strCall As String)
        Frm.TextBox4.Text = strCall
        Frm.TextBox5.Text = "MI123"
        Frm.TextBox6.Text = "Sam Listener"
        Frm.TextBox7.Text = "Street 1"
        Frm.TextBox9.Text = "sam@example.com"
        Using New Dialogs()
            Frm.Button2.PerformClick()
        End Using
        Frm.Timer1.Stop()
        Frm.TabControl1.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Types a heard QSO a minute after the one before and presses Save; returns the message
    ''' boxes it showed.
    ''' </summary>
    Protected Function LogQso(ByVal strCall1 As String, ByVal strMsg1 As String, ByVal strCall2 As String, ByVal strMsg2 As String,
                              Optional ByVal strBand As String = "80", Optional ByVal strMode As String = "CW") As List(Of String)
        dtmQso = dtmQso.AddMinutes(1)
        Frm.DateTimePicker1.Value = dtmQso
        Frm.CboBand.Text = strBand
        Frm.CboMode.Text = strMode
        Frm.TextBox1.Text = strCall1
        Frm.TextBox2.Text = strMsg1
        Frm.TextBox10.Text = strCall2
        Frm.TextBox3.Text = strMsg2
        Using d As New Dialogs()
            Frm.Button1.PerformClick()
            Return d.Shown
        End Using
    End Function

    Protected Shared Function Count(ByVal strWhere As String) As Long
        Return FcnGetValue(Of Long)("SELECT COUNT(*) FROM qsos WHERE " & strWhere)
    End Function

    Protected Shared Function Backups() As String()
        Return Directory.GetFiles(Folder, "Backup *Naval Logger SWL.mdb")
    End Function

    Protected Function GridColumn(ByVal strColumn As String) As List(Of String)
        Return Frm.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(strColumn).Value)).ToList()
    End Function

    ''' <summary>
    ''' Raises a control's protected On... method, as the user's key or mouse would.
    ''' </summary>
    Protected Shared Sub Raise(ByVal target As Object, ByVal strMethod As String, ByVal e As EventArgs)
        target.GetType().GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(target, {e})
    End Sub

    Protected Function Invoke(ByVal strMethod As String, ParamArray args As Object()) As Object
        Return GetType(FrmLogo).GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(Frm, args)
    End Function

    ''' <summary>
    ''' Runs a menu item that opens a modal window, then acts in that window as a user would.
    ''' </summary>
    Protected Shared Function InWindow(ByVal item As ToolStripItem, ByVal strType As String, ByVal act As Action(Of Form), ParamArray answers As DialogResult()) As List(Of String)
        Using d As New Dialogs(answers), watcher As New Timer With {.Interval = 50}
            AddHandler watcher.Tick, Sub()
                                         For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                                             If form.GetType().Name = strType AndAlso form.Visible Then
                                                 watcher.Stop()
                                                 act(form)
                                             End If
                                         Next
                                     End Sub
            watcher.Start()
            item.PerformClick()
            Return d.Shown
        End Using
    End Function

    ''' <summary>
    ''' Runs a menu item that opens a file dialog and chooses strFile in it; strFilter gets the
    ''' filter the dialog offered.
    ''' </summary>
    Protected Shared Function ChooseFile(ByVal item As ToolStripItem, ByVal strFile As String, Optional ByRef strFilter As String = "", Optional ByVal answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim filter As String = ""
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim shown = InWindow(item, "DialogForm", Sub(form)
                                                     Dim dialog = form.GetType().GetField("owner", flags).GetValue(form)
                                                     filter = CStr(GetType(FileDialog).GetField("filter", flags).GetValue(dialog))
                                                     CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = strFile
                                                     CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
                                                 End Sub, answer)
        strFilter = filter
        Return shown
    End Function

End Class

''' <summary>
''' Answers the modal message boxes that the program's handlers show, as a user would: a Windows
''' Forms timer finds the open box, records its caption and text, and closes it with the answer
''' the test has queued (OK when none is queued).
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private WithEvents Timer As New Timer With {.Interval = 20}

    Public Sub New(ParamArray answers As DialogResult())
        For Each answer In answers
            Me.Answers.Enqueue(answer)
        Next
        Timer.Start()
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            If form.GetType().Name = "MessageBoxForm" AndAlso form.Visible Then
                Dim text = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
                Shown.Add(form.Text & ": " & CStr(text))
                form.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lets the program's message loop run for a while, so its timers tick and boxes are answered.
    ''' </summary>
    Public Shared Sub Pump(ByVal dblSeconds As Double)
        Dim until = Date.Now.AddSeconds(dblSeconds)
        While Date.Now < until
            Application.DoEvents()
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Stop()
        Timer.Dispose()
    End Sub
End Class

' Stand-in for the Windows shell behind Process.Start, as far as the programs use it: a URL goes
' to the web browser, as Windows hands it on, here to the xdg-open found on PATH (stubs/xdg-open
' under the start commands): Mono 6.8 finds that opener but never runs it. Everything else goes to
' the framework's Process as it is.
Namespace Global.System.Diagnostics

    Public Class Process
        Private Shared ReadOnly Framework As Type = GetType(ProcessStartInfo).Assembly.GetType("System.Diagnostics.Process")
        Private ReadOnly real As Object

        Private Sub New(ByVal o As Object)
            real = o
        End Sub

        Public Shared Function Start(ByVal fileName As String, Optional ByVal arguments As String = "") As Process
            Dim info As New ProcessStartInfo(fileName, arguments)
            If fileName.Contains("://") Then info = New ProcessStartInfo("xdg-open", fileName) With {.UseShellExecute = False}
            Return New Process(Framework.GetMethod("Start", {GetType(ProcessStartInfo)}).Invoke(Nothing, {info}))
        End Function

        Public Shared Function GetCurrentProcess() As Process
            Return New Process(Framework.GetMethod("GetCurrentProcess", Type.EmptyTypes).Invoke(Nothing, Nothing))
        End Function

        Public ReadOnly Property ProcessName As String
            Get
                Return real.ProcessName
            End Get
        End Property

        Public ReadOnly Property Id As Integer
            Get
                Return real.Id
            End Get
        End Property
    End Class

End Namespace

''' <summary>
''' What the stand-ins for Windows Explorer and the web browser (stubs/explorer.exe, stubs/xdg-open)
''' were handed: they record it in naval-logger-opened.txt of the temporary folder.
''' </summary>
Public Module Handed

    Public ReadOnly Record As String = Path.Combine(Path.GetTempPath(), "naval-logger-opened.txt")

    ''' <summary>
    ''' Waits up to 10 s for strWhat to be recorded; returns strWhat, or else what was recorded.
    ''' </summary>
    Public Function Opened(ByVal strWhat As String) As String
        Dim until = Date.Now.AddSeconds(10)
        While Date.Now < until
            If File.Exists(Record) AndAlso File.ReadAllText(Record).Contains(strWhat) Then Return strWhat
            Threading.Thread.Sleep(100)
        End While
        Return If(File.Exists(Record), File.ReadAllText(Record), "")
    End Function

End Module

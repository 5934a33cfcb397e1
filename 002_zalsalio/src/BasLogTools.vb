' Appends timestamped lines to one text log in the application's base directory. LogError and
' LogTrace each open the file, append one line and close it, so every entry is on disk when the
' call returns. Only LogError is silenced by blnNoLogwriting. SubCreateLogIfnot writes a
' connection line and the WriteTrace system summary when the log file is not yet present.
Imports System.IO
Imports System.Globalization
Imports System.Reflection

Module BasLogTools
    Public strLogfile As String
    Public blnNoLogwriting As Boolean = False
    Public Sub WriteTrace()
        Try
            Dim currentProcess As Process = Process.GetCurrentProcess()
            Dim processName As String = currentProcess.ProcessName
            Dim processID As Integer = currentProcess.Id
            ' Logged as the system manufacturer, the value is the first word of the OS full name,
            ' split at spaces.
            Dim systemManufacturer As String = My.Computer.Info.OSFullName.Split(" "c)(0)
            Dim physicalMemory As Long = My.Computer.Info.AvailablePhysicalMemory
            Dim userName As String = Environment.UserName
            Dim userDomainName As String = Environment.UserDomainName

            LogTrace("**System Information**")
            LogTrace("TimeSeparator: " & CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator())
            LogTrace("dateSeparator: " & CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator())
            LogTrace("Folder: " & CurDir())
            LogTrace("strDatabase: " & strDatabase)
            LogTrace("strAppFolder: " & IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location))
            LogTrace("Operating System: " & Environment.OSVersion.VersionString)
            LogTrace("Process Name: " & processName)
            LogTrace("Process ID: " & processID)
            LogTrace("System Manufacturer: " & systemManufacturer)
            LogTrace("Physical Memory: " & physicalMemory & " bytes")
            LogTrace("**Environment Variables**")
            LogTrace("User Name: " & userName)
            LogTrace("User Domain Name: " & userDomainName)

        Catch ex As Exception
            ' En caso de error al recopilar la información del sistema, puedes manejarlo aquí
            LogTrace("Error collecting system information: " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' errObject is read late-bound, so it must expose Number and Description members, as the
    ''' Visual Basic Err object does.
    ''' </summary>
    Public Sub LogError(errObject As Object, strSanoma As String)
        If blnNoLogwriting Then
            Exit Sub
        End If
        Dim logFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strLogfile)
        Dim errore As String = "Nro " & errObject.Number & " " & errObject.Description & "/" & strSanoma
        Using writer As New StreamWriter(logFilePath, True)
            ' Local time on a 24-hour clock, year first, so appended lines also sort in time order
            ' as text.
            Dim timestamp As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            writer.WriteLine(timestamp & " - " & errore)
        End Using

    End Sub


    Public Sub LogTrace(strSanoma As String)
        Dim logFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strLogfile)
        Using writer As New StreamWriter(logFilePath, True)
            Dim timestamp As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            writer.WriteLine(timestamp & " - " & strSanoma)
        End Using
    End Sub

    Public Sub SubCreateLogIfnot()
        ' The header is written only for a log not yet on disk. This check joins strAppFolder and
        ' strLogfile by plain concatenation, while the writers build their path with Path.Combine
        ' from the base directory.
        If (Not My.Computer.FileSystem.FileExists(strAppFolder & strLogfile)) Then
            LogTrace("Connected " & strConnectCommand)
            WriteTrace()
        End If
    End Sub

End Module

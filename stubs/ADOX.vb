' Stand-in for ADOX.Catalog, the COM object that creates an Access database file (here the empty
' SQLite file that OleDb.vb opens), and for Marshal.ReleaseComObject, which under Mono accepts
' only real COM objects: the stand-in Catalog is released as a no-op, anything else goes on to
' the framework's Marshal.
Imports System.IO
Imports System.Reflection

Namespace Global.ADOX

    <Runtime.InteropServices.ProgId("ADOX.Catalog")>
    Public Class Catalog
        ''' <summary>
        ''' Makes the empty database file named by Data Source.
        ''' </summary>
        Public Sub Create(ByVal strConnection As String)
            File.WriteAllBytes(New System.Data.OleDb.OleDbConnection(strConnection).DataSource, New Byte() {})
        End Sub
    End Class

End Namespace

Namespace Global.System.Runtime.InteropServices

    Public NotInheritable Class Marshal
        Public Shared Function ReleaseComObject(ByVal o As Object) As Integer
            If TypeOf o Is ADOX.Catalog Then Return 0
            Return GetType(Object).Assembly.GetType("System.Runtime.InteropServices.Marshal").InvokeMember("ReleaseComObject", BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, New Object() {o})
        End Function
    End Class

End Namespace

' Stand-in for the .NET Framework's Regasm.exe, which this machine lacks: "/CODEBASE path"
' registers each COM-visible class with a ProgId of the assembly in the registry (under
' Wow6432Node\CLSID when run from Framework, not Framework64, on a 64-bit OS), "/unregister path"
' deletes those keys. Other switches are ignored.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Module Regasm
    Function Main(ByVal args As String()) As Integer
        Dim bUnregister As Boolean = args.Any(Function(a) a.Equals("/unregister", StringComparison.OrdinalIgnoreCase))
        Dim sPath As String = args.Last()
        Dim sRoot As String = "CLSID\"
        If Environment.Is64BitOperatingSystem AndAlso Not Assembly.GetEntryAssembly().Location.Contains("Framework64") Then
            sRoot = "Wow6432Node\CLSID\"
        End If
        Dim asm As Assembly = Assembly.LoadFrom(sPath)
        For Each t As Type In asm.GetTypes()
            Dim progId As ProgIdAttribute = t.GetCustomAttribute(Of ProgIdAttribute)()
            If progId Is Nothing OrElse Not t.IsPublic OrElse Not If(t.GetCustomAttribute(Of ComVisibleAttribute)()?.Value, True) Then Continue For
            Dim sClsid As String = t.GUID.ToString("B").ToUpper()
            If bUnregister Then
                Registry.ClassesRoot.DeleteSubKeyTree(progId.Value, False)
                Registry.ClassesRoot.DeleteSubKeyTree(sRoot & sClsid, False)
                Console.WriteLine("Unregistered " & progId.Value & " " & sClsid)
            Else
                Registry.ClassesRoot.CreateSubKey(progId.Value & "\CLSID").SetValue("", sClsid)
                Dim server As RegistryKey = Registry.ClassesRoot.CreateSubKey(sRoot & sClsid & "\InprocServer32")
                server.SetValue("", "mscoree.dll")
                server.SetValue("Class", t.FullName)
                server.SetValue("Assembly", asm.FullName)
                server.SetValue("RuntimeVersion", asm.ImageRuntimeVersion)
                server.SetValue("CodeBase", New Uri(IO.Path.GetFullPath(sPath.Replace("\", "/"))).AbsoluteUri)
                Console.WriteLine("Registered " & progId.Value & " " & sClsid & " at " & sRoot)
            End If
        Next
        Return 0
    End Function
End Module

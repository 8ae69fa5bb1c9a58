Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests run one at a time because they share module dictionaries, environment variables and
''' registry keys; each instance has its own random work folder.
''' </summary>
Public Class InstallerTests
    Implements IDisposable

    Private Const sAddinKey As String = "SOFTWARE\Microsoft\Office\Excel\Addins\xCELLhash.Connect"
    Private Const sUninstallKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\xCELLhash"
    Private ReadOnly sWork As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly sAppFold As String = Path.Combine(sWork, "app")
    Private ReadOnly sSetFold As String = Path.Combine(sWork, "settings")
    Private ReadOnly sDll As String = Path.Combine(sAppFold, "xCELLhash.dll")

    Public Sub New()
        IO.Directory.CreateDirectory(Path.Combine(sWork, "temp"))
        ' Redirecting temp keeps any files that install writes to temp inside the work folder.
        Environment.SetEnvironmentVariable("temp", Path.Combine(sWork, "temp"))
        ' windir points four folders up from the test output to stubs\windir, where installApp
        ' finds Regasm; one test points it elsewhere so that lookup fails.
        Environment.SetEnvironmentVariable("windir", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "windir")))
        ' The checks and settings are module state and would otherwise carry values from the
        ' previous test.
        resetInstallChecks()
        g_Settings = New Dictionary(Of String, String)
    End Sub

    ' What frmStart puts in before each run, on this 64-bit machine without a 32-bit Excel.
    Private Shared Sub resetInstallChecks()
        g_dicInstallChecks.Clear()
        ' Strings, not the integers frmStart stores, but with the same meaning: a 64-bit OS and a
        ' 64-bit Excel.
        g_dicInstallChecks("OSArch") = "64"
        g_dicInstallChecks("ExcelArch") = "64"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after every test, pass or fail, so the registry keys and files it leaves are
        ' cleared.
        uninstallApp(2, sAppFold, sSetFold)
        IO.Directory.Delete(sWork, True)
    End Sub

    <Fact>
    Public Sub InstallUnpacksRegistersAndWritesSettings()
        installApp(sAppFold, sSetFold)

        Assert.True(File.GetAttributes(Path.Combine(sAppFold, "eula.txt")).HasFlag(FileAttributes.ReadOnly))
        Assert.True(File.Exists(Path.Combine(sAppFold, "Microsoft.Office.Interop.Excel.dll")))
        Assert.Contains("<LicType>Trial</LicType>", File.ReadAllText(Path.Combine(sSetFold, "license.xml")))
        ' CDB holds the file URI of the unpacked DLL.
        Assert.Equal(New Uri(sDll).AbsoluteUri, g_dicInstallChecks("CDB"))
        Assert.Equal(3, Registry.LocalMachine.OpenSubKey(sAddinKey).GetValue("LoadBehavior"))
        Assert.Equal("1.2.0.0", Registry.LocalMachine.OpenSubKey(sUninstallKey).GetValue("DisplayVersion"))

        ' Reading the settings back fills g_Settings, which starts as a fresh trial with TryCnt
        ' "00" and an empty TransID.
        Assert.True(priorAppInstall(sSetFold))
        Assert.Equal("00", g_Settings("TryCnt"))
        Assert.Equal("Trial", g_Settings("LicType"))
        Assert.Equal("", g_Settings("TransID"))
        Assert.True(Date.Parse(g_Settings("FileCreateDate")) <= Date.Now)
    End Sub

    <Fact>
    Public Sub ReinstallKeepsAPurchasedLicenceThroughTemp()
        installApp(sAppFold, sSetFold)
        File.WriteAllText(Path.Combine(sSetFold, "license.xml"), "<license><LicType>Full</LicType></license>")
        ' Mimics what priorAppInstall would load for a bought licence.
        g_Settings = New Dictionary(Of String, String) From {{"LicType", "Full"}, {"TransID", "T-42"}}

        ' Mode 1 empties the application folder but keeps the folder, and drops the add-in key.
        uninstallApp(1, sAppFold, sSetFold)
        Assert.Empty(IO.Directory.GetFiles(sAppFold))
        Assert.Null(Registry.LocalMachine.OpenSubKey(sAddinKey))

        ' The first install added entries such as CDB to the checks, so they are reset as frmStart
        ' would.
        resetInstallChecks()
        installApp(sAppFold, sSetFold)
        Assert.Contains("Full", File.ReadAllText(Path.Combine(sSetFold, "license.xml")))
        Assert.Equal("T-42", File.ReadAllText(Path.Combine(sSetFold, "TID.txt")))
        ' The Full licence and TransID survive the reinstall, and no xml file is left in the
        ' redirected temp folder.
        Assert.False(File.Exists(Path.Combine(sWork, "temp", "xCELLhash.xml")))
    End Sub

    <Fact>
    Public Sub RemoveDeletesKeysAndTheApplicationFolder()
        installApp(sAppFold, sSetFold)
        ' Loads the settings as frmStart's Load does before Remove is pressed.
        priorAppInstall(sSetFold)

        uninstallApp(2, sAppFold, sSetFold)
        Assert.False(IO.Directory.Exists(sAppFold))
        Assert.Null(Registry.ClassesRoot.OpenSubKey("xCELLhash.Connect"))
        Assert.Null(Registry.LocalMachine.OpenSubKey(sAddinKey))
        Assert.Null(Registry.LocalMachine.OpenSubKey(sUninstallKey))
        Assert.False(File.Exists(Path.Combine(sWork, "temp", "xCELLhash.xml")))
    End Sub

    <Fact>
    Public Sub MissingRegasmFailsWithStage200AndALog()
        ' The work folder holds no Regasm, so install stops at stage 200.
        Environment.SetEnvironmentVariable("windir", sWork)

        Assert.Equal("ERROR (200)", Assert.Throws(Of Exception)(Sub() installApp(sAppFold, sSetFold)).Message)
        ' The log is UTF-16 text stored as Base64; DLL=True shows the DLL was unpacked before the
        ' failure.
        Dim sLog As String = Encoding.Unicode.GetString(Convert.FromBase64String(File.ReadAllText(Path.Combine(sAppFold, "INSTALL_LOG.TXT"))))
        Assert.Contains("DLL=True", sLog)
        Assert.Contains(Environment.NewLine & "RGA=", sLog)
    End Sub

    <Fact>
    Public Sub UnreadableSettingsFileGivesMessage101()
        IO.Directory.CreateDirectory(sSetFold)
        File.WriteAllText(Path.Combine(sSetFold, "user.dat"), "not a settings file")

        ' A bad settings file raises code [101], while priorAppInstall turns the same file into
        ' False.
        Assert.Contains("[101]", Assert.Throws(Of ApplicationException)(Function() ReadSettingsFromFile(Path.Combine(sSetFold, "user.dat"))).Message)
        Assert.False(priorAppInstall(sSetFold))
    End Sub
End Class

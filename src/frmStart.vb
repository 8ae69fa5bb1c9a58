Imports System.IO
Imports Microsoft.Win32

Public Class frmStart
    ''' <summary>
    ''' Both folders are fixed when the form is built and are passed unchanged to every install and
    ''' uninstall call.
    ''' </summary>
    Private g_sAppFold As String = Environment.GetEnvironmentVariable("ProgramFiles") & "\" & g_sAppName
    Private g_sSetFold As String = g_sCommonAppFldr & "\" & g_sAppName
    ''' <summary>
    ''' Set once on Load; it picks the button captions and whether Install removes first.
    ''' </summary>
    Private g_bInstalled As Boolean

    Private Sub frmStart_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        g_dicInstallChecks("OSArch") = If(Environment.Is64BitOperatingSystem, 64, 32)
        ' A 64-bit OS with an Excel key under Wow6432Node means a 32-bit Excel, so ExcelArch is
        ' 32; otherwise ExcelArch copies OSArch, giving 64 or 32.
        If g_dicInstallChecks("OSArch") = 64 AndAlso Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Office\Excel") IsNot Nothing Then
            g_dicInstallChecks("ExcelArch") = 32
        Else
            g_dicInstallChecks("ExcelArch") = g_dicInstallChecks("OSArch")
        End If

        g_bInstalled = priorAppInstall(g_sSetFold)
        lblStatus.Text = g_sAppName & If(g_bInstalled, " is installed.", " is not installed.")
        btnInstall.Text = If(g_bInstalled, "Reinstall", "Install")
        btnRemove.Enabled = g_bInstalled
    End Sub

    Private Function excelClosed() As Boolean
        ' Install and Remove both stop here while Excel is running.
        If isExcelRunning() Then
            MsgBox("Please close Excel, then try again.", MsgBoxStyle.Exclamation, g_sAppName)
            Return False
        End If
        Return True
    End Function

    Private Sub btnInstall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInstall.Click
        If Not excelClosed() Then Return
        Try
            ' A reinstall first runs mode 1, the partial removal, before the new files go in.
            If g_bInstalled Then uninstallApp(1, g_sAppFold, g_sSetFold)
            installApp(g_sAppFold, g_sSetFold)
            ' Registration runs only where a TID.txt exists in the settings folder; a failed
            ' registration warns but still reports success.
            If File.Exists(g_sSetFold & "\TID.txt") AndAlso Not webRegister(File.ReadAllText(g_sSetFold & "\TID.txt")) Then
                MsgBox("Web registration of " & g_sAppName & " did not complete.", MsgBoxStyle.Exclamation, g_sAppName)
            End If
            MsgBox(g_sAppName & " is installed.", MsgBoxStyle.Information, g_sAppName)
            Close()
        Catch ex As Exception
            ' Any exception from removal, install or registration is shown and the form stays open
            ' for another try.
            MsgBox(ex.Message, MsgBoxStyle.Critical, g_sAppName)
        End Try
    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
        If Not excelClosed() Then Return
        ' Mode 2 is the full removal.
        uninstallApp(2, g_sAppFold, g_sSetFold)
        MsgBox(g_sAppName & " is removed.", MsgBoxStyle.Information, g_sAppName)
        Close()
    End Sub
End Class

' Installs, registers and uninstalls an Excel COM add-in, and keeps its machine-bound settings
' file. installApp unpacks embedded resources to disk, runs Regasm on the add-in DLL, writes the
' Office add-in and uninstall registry keys, creates the encrypted settings file and opens up the
' settings folder's permissions. uninstallApp reverses the registration and removes files, first
' backing up a non-trial license to the temp folder so a later installApp can restore it. Step
' results go into g_dicInstallChecks, and priorAppInstall loads g_Settings, which install and
' uninstall then read.
Imports Microsoft.Win32.Registry
Imports Microsoft.Win32
Imports System.Reflection
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Runtime.InteropServices

Module modInstaller
    Friend Const g_sAppName As String = "xCELLhash"
    ''' <summary>
    ''' Base folder for the per-machine copy of this executable that the uninstall entry points at.
    ''' </summary>
    Friend g_sCommonAppFldr As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
    ''' <summary>
    ''' Settings read back from user.dat by priorAppInstall; installApp and uninstallApp expect
    ''' TransID and LicType keys in it.
    ''' </summary>
    Friend g_Settings As New Dictionary(Of String, String)
    ''' <summary>
    ''' Log of install steps keyed by short codes; Boolean results are stored as "True"/"False"
    ''' text. OSArch and ExcelArch must already be present, because the install and uninstall steps
    ''' look them up and compare them with 32 or 64.
    ''' </summary>
    Friend g_dicInstallChecks As New Dictionary(Of String, String)
    ''' <summary>
    ''' Try count written into a new settings file; priorAppInstall resets it to "00" when no
    ''' earlier install is found.
    ''' </summary>
    Private g_slicTryCnt As String = "00"


    ''' <summary>
    ''' Writes a named resource to a file, overwriting any existing file. With bString the resource
    ''' is read as a string and stored as UTF-8, otherwise as raw bytes. All errors are swallowed,
    ''' so callers check File.Exists afterwards.
    ''' </summary>
    Private Sub unPackResource(ByVal strItemName As String, ByVal strFileName As String, ByVal bString As Boolean)
        'strItemName is name of resource item that is being unpacked.
        'strFileName is name of file that the resource item will be unpacked to.
        Dim bItemData As Byte() = Nothing

        Try
            If bString Then
                bItemData = System.Text.Encoding.UTF8.GetBytes(My.Resources.GetItemString(strItemName))
            Else
                bItemData = My.Resources.GetItem(strItemName)
            End If

            ' A resource that is not found gives Nothing, and then no file is created.
            If Not (IsNothing(bItemData)) Then
                Using ofile As New System.IO.FileStream(strFileName, IO.FileMode.Create)
                    ofile.Write(bItemData, 0, bItemData.Length)
                    ofile.Flush()
                    ofile.Close()
                    ofile.Dispose()
                End Using
                bItemData = Nothing
            End If
            ' With no arguments, closes every file opened through the Visual Basic FileOpen
            ' functions.
            FileClose()
        Catch ex As Exception
            'exception ignored
        End Try
    End Sub
    ''' <summary>
    ''' Each step records its result in g_dicInstallChecks, and a failing step throws a coded error
    ''' such as ERROR (200). The outer handler then writes the log and rethrows. Because the checks
    ''' use Add, calling this twice without clearing the dictionary throws on the first duplicate
    ''' key.
    ''' </summary>
    Friend Sub installApp(ByVal g_AppFold As String, ByVal g_SetFold As String)
        Dim LKey As Microsoft.Win32.RegistryKey
        Dim sTempLicFile As String

        Try
            'application files
            Directory.CreateDirectory(g_AppFold)
            Directory.CreateDirectory(g_SetFold)

            'unpack required files
            unPackResource(g_sAppName, g_AppFold & "\xCELLhash.dll", False)
            g_dicInstallChecks.Add("DLL", File.Exists(g_AppFold & "\xCELLhash.dll"))
            unPackResource("Eula", g_AppFold & "\eula.txt", True)
            g_dicInstallChecks.Add("EUL", File.Exists(g_AppFold & "\eula.txt"))
            ' Marked read-only, so uninstallApp has to reset the attribute before it can delete
            ' the folder.
            File.SetAttributes(g_AppFold & "\eula.txt", FileAttributes.ReadOnly)
            ' A relative path, so the license is looked for in the current working directory;
            ' otherwise a trial license resource is unpacked.
            If File.Exists("license.xml") Then
                'we received a file from the ActiveX assistant so use it
                File.Copy("license.xml", g_SetFold & "\license.xml", True)
                If File.Exists("TID.txt") Then
                    File.Copy("TID.txt", g_SetFold & "\TID.txt", True)
                End If
            Else
                'create a trial license file
                unPackResource("license_trial", g_SetFold & "\license.xml", True)
            End If
            g_dicInstallChecks.Add("LIC", File.Exists(g_SetFold & "\license.xml"))

            'embedded Assembly References
            If Not checkRequiredAssembly("extensibility,", "version=""7.0.9466.0""") Then
                unPackResource("extensibility", g_AppFold & "\extensibility.dll", False)
                g_dicInstallChecks.Add("DLLext", File.Exists(g_AppFold & "\extensibility.dll"))
            End If
            If Not checkRequiredAssembly("Microsoft.Office.Interop.Excel,", "version=""12.0.0.0000000""") Then
                unPackResource("Microsoft_Office_Interop_Excel", g_AppFold & "\Microsoft.Office.Interop.Excel.dll", False)
                g_dicInstallChecks.Add("DLLofc", File.Exists(g_AppFold & "\Microsoft.Office.Interop.Excel.dll"))
            End If
            If Not checkRequiredAssembly("Microsoft.Vbe.Interop,", "version=""12.0.0.0000000""") Then
                unPackResource("Microsoft_Vbe_Interop", g_AppFold & "\Microsoft.Vbe.Interop.dll", False)
                g_dicInstallChecks.Add("DLLvbe", File.Exists(g_AppFold & "\Microsoft.Vbe.Interop.dll"))
            End If

            Try
                'register application
                Dim g_sSysVer As String = RuntimeEnvironment.GetSystemVersion()
                Dim g_sRegFile As String = "\Microsoft.NET\Framework\" & g_sSysVer & "\Regasm.exe"
                ' The framework folder follows Excel's bitness, not this process's, so the DLL
                ' gets registered for the view of the registry that Excel reads.
                If g_dicInstallChecks("ExcelArch") = 64 Then
                    'if x64 then open x64 regasm
                    g_sRegFile = "\Microsoft.NET\Framework64\" & g_sSysVer & "\Regasm.exe"
                End If
                Dim startInfo As New ProcessStartInfo(System.Environment.GetEnvironmentVariable("windir") & g_sRegFile)
                startInfo.UseShellExecute = False
                startInfo.RedirectStandardOutput = True
                startInfo.RedirectStandardError = True
                ' /CODEBASE records the DLL's file path in the registration, which is then read
                ' back below as CodeBase.
                startInfo.Arguments = "/SILENT /NOLOGO /CODEBASE """ & g_AppFold & "\xCELLhash.dll"""
                startInfo.WindowStyle = ProcessWindowStyle.Hidden
                startInfo.CreateNoWindow = True
                Dim OurProcess As New Process()
                OurProcess.StartInfo = startInfo               'starts the process with the options
                OurProcess.Start()                                                'start the process now
                Dim sErrStatus As New Text.StringBuilder
                sErrStatus.Append(OurProcess.StandardOutput.ReadToEnd())
                sErrStatus.Append(OurProcess.StandardError.ReadToEnd())
                OurProcess.WaitForExit()
                ' Regasm's combined output is kept for the log whatever it says; only an exception
                ' while starting it counts as a failure here.
                g_dicInstallChecks.Add("RGA", sErrStatus.ToString())
            Catch ex As Exception
                g_dicInstallChecks.Add("RGA", ex.Message)
                Throw New Exception("ERROR (200)")
            End Try

            Try
                'get installation path
                LKey = ClassesRoot.OpenSubKey("xCELLhash.Connect\CLSID", False)
                If g_dicInstallChecks("OSArch") = 64 And g_dicInstallChecks("ExcelArch") = 32 Then
                    LKey = ClassesRoot.OpenSubKey("Wow6432Node\CLSID\" & _
                           LKey.GetValue("").ToString & "\InprocServer32", False)
                Else
                    LKey = ClassesRoot.OpenSubKey("CLSID\" & _
                           LKey.GetValue("").ToString & "\InprocServer32", False)
                End If
                g_dicInstallChecks.Add("CDB", LKey.GetValue("CodeBase").ToString)
            Catch ex As Exception
                g_dicInstallChecks.Add("CDB", "ERROR")
                Throw New Exception("ERROR (300)")
            End Try

            'Microsoft Add-in registration info
            LKey = LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Office\Excel\Addins\xCELLhash.Connect", RegistryKeyPermissionCheck.ReadWriteSubTree)
            If g_dicInstallChecks("OSArch") = 64 And g_dicInstallChecks("ExcelArch") = 32 Then
                LKey = LocalMachine.CreateSubKey("SOFTWARE\Wow6432Node\Microsoft\Office\Excel\Addins\xCELLhash.Connect", RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If
            LKey.SetValue("FriendlyName", g_sAppName, Microsoft.Win32.RegistryValueKind.String)
            LKey.SetValue("Description", "Microsoft Office Excel 2007/2010/2013/2016 Add-In that allows selected cell(s) value to be hashed.", Microsoft.Win32.RegistryValueKind.String)
            ' LoadBehavior 3 tells Office to load the add-in at startup.
            LKey.SetValue("LoadBehavior", 3, Microsoft.Win32.RegistryValueKind.DWord)

            'add/remove program info
            LKey = LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & g_sAppName, RegistryKeyPermissionCheck.ReadWriteSubTree)
            LKey.SetValue("DisplayName", g_sAppName, Microsoft.Win32.RegistryValueKind.String)
            LKey.SetValue("DisplayVersion", System.Diagnostics.FileVersionInfo.GetVersionInfo(g_AppFold + "\xCELLhash.dll").FileVersion.ToString(), Microsoft.Win32.RegistryValueKind.String)
            ' This points at a copy of this executable under CommonApplicationData\PRIBEVIO, which
            ' must already be there.
            LKey.SetValue("UninstallString", g_sCommonAppFldr & "\PRIBEVIO\" & Assembly.GetExecutingAssembly.GetName().Name & ".exe", Microsoft.Win32.RegistryValueKind.String)
            LKey.SetValue("Publisher", "QuadeDor Solutions, LLC", Microsoft.Win32.RegistryValueKind.String)
            LKey.SetValue("URLInfoAbout", "http://www.QuadeDorSolutions.example", Microsoft.Win32.RegistryValueKind.String)
            LKey.SetValue("DisplayIcon", g_sCommonAppFldr & "\PRIBEVIO\" & System.IO.Path.GetFileName(Assembly.GetExecutingAssembly().Location), Microsoft.Win32.RegistryValueKind.String)
            ' Multiplying by about 1/1024 gives kilobytes, e.g. 20480 bytes gives just under 20.
            ' The registry value is stored as a DWord.
            LKey.SetValue("EstimatedSize", New FileInfo(g_AppFold & "\xCELLhash.dll").Length * 0.000976562, Microsoft.Win32.RegistryValueKind.DWord)

            'create settings file
            Try
                createSettingsFile(g_SetFold & "\user.dat")
                g_dicInstallChecks.Add("SET", File.Exists(g_SetFold & "\user.dat"))
                'set settings folder permissions
                Set_Folder_Permissions(g_SetFold)
            Catch ex As Exception
                g_dicInstallChecks.Add("SET", ex.Message)
                Throw New Exception("ERROR (400)")
            End Try

            'move temp file to sett loc if found
            sTempLicFile = Environment.GetEnvironmentVariable("temp") & "\xCELLhash.xml"
            If File.Exists(sTempLicFile) Then
                Try
                    File.Copy(sTempLicFile, g_SetFold & "\license.xml", True)
                    File.SetAttributes(g_SetFold & "\license.xml", FileAttributes.ReadOnly)
                    File.Delete(sTempLicFile)
                    ' Needs TransID in g_Settings; if it is missing, the exception is ignored
                    ' after the temp file has already been moved.
                    If g_Settings("TransID").Length > 0 Then
                        File.WriteAllText(g_SetFold & "\TID.txt", g_Settings("TransID"))
                    End If
                Catch ex As Exception
                    'ignore exception
                End Try
            End If
        Catch ex As Exception
            Dim sTemp As New Text.StringBuilder
            For Each kvp In g_dicInstallChecks
                sTemp.AppendLine(kvp.Key & "=" & kvp.Value)
            Next
            ' The log is UTF-16 text stored as Base64, one Key=Value line per check.
            File.WriteAllText(g_AppFold & "\INSTALL_LOG.TXT", Convert.ToBase64String(Encoding.Unicode.GetBytes(sTemp.ToString)))
            ' Only the message is kept, so callers see the coded text such as ERROR (300).
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' iLvl 2 deletes the whole application folder. Any other value deletes only the files directly
    ''' in it and leaves its subfolders. Errors at every stage are swallowed, so the method never
    ''' throws.
    ''' </summary>
    Friend Sub uninstallApp(ByVal iLvl As Integer, ByVal g_appFold As String, ByVal g_setFold As String)
        Dim sTempCopy As String

        Try
            Try
                If File.Exists(g_appFold & "\xCELLhash.dll") Then
                    'unregister dll
                    Dim g_sSysVer As String = RuntimeEnvironment.GetSystemVersion()
                    Dim g_sRegFile As String = "\Microsoft.NET\Framework\" & g_sSysVer & "\Regasm.exe"
                    ' Picks the same Regasm bitness as installApp so that the matching registry
                    ' view is unregistered.
                    If g_dicInstallChecks("ExcelArch") = 64 Then
                        'if x64 then open x64 subfol regasm
                        g_sRegFile = "\Microsoft.NET\Framework64\" & g_sSysVer & "\Regasm.exe"
                    End If
                    Dim startInfo As New ProcessStartInfo(System.Environment.GetEnvironmentVariable("windir") & g_sRegFile)
                    startInfo.UseShellExecute = False
                    startInfo.Arguments = "/SILENT /NOLOGO /unregister """ & g_appFold & "\xCELLhash.dll"""
                    startInfo.WindowStyle = ProcessWindowStyle.Hidden
                    startInfo.CreateNoWindow = True
                    Dim OurProcess As New Process()
                    OurProcess.StartInfo = startInfo                                  'starts the process with the options
                    OurProcess.Start()                                                'start the process now
                    ' Waits for Regasm to finish so the DLL is no longer in use when the files are
                    ' deleted below.
                    OurProcess.WaitForExit()
                End If
            Catch ex As Exception
                'just ignore
            End Try

            'remove registry keys
            Try
                ' Deletes only the add-in key that installApp wrote values to for this
                ' architecture pair.
                If g_dicInstallChecks("OSArch") = 64 And g_dicInstallChecks("ExcelArch") = 32 Then
                    LocalMachine.DeleteSubKeyTree("SOFTWARE\Wow6432Node\Microsoft\Office\Excel\Addins\xCELLhash.Connect")
                Else
                    LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Office\Excel\Addins\xCELLhash.Connect")
                End If
                LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\xCELLhash")
            Catch ex As Exception
                'ignore any error.
            End Try

            'keep us a copy of license if valid
            sTempCopy = g_setFold & "\license.xml"
            ' Needs LicType in g_Settings; if it is missing, the lookup throws and the outer
            ' handler ends the uninstall before any files are removed.
            If (File.Exists(sTempCopy) And Not g_Settings("LicType").Equals("Trial")) Then
                File.SetAttributes(sTempCopy, FileAttributes.Normal)
                ' installApp looks for this backup and restores it.
                File.Copy(sTempCopy, Environment.GetEnvironmentVariable("temp") & "\xCELLhash.xml", True)
            End If

            'remove from file system
            Select Case iLvl
                Case 2 'Completest
                    'remove entire installation file structure
                    File.SetAttributes(g_appFold & "\eula.txt", FileAttributes.Normal)
                    Directory.Delete(g_appFold, True)
                Case Else 'Default, not much of a chose here
                    For Each f As String In Directory.GetFiles(g_appFold)
                        File.SetAttributes(f, FileAttributes.Normal)
                        File.Delete(f)
                    Next
            End Select
        Catch ex As Exception
            'we have tolerance here
        End Try
    End Sub
    ''' <summary>
    ''' Scans the modules of every process for a name containing both "excel" and ".exe", e.g.
    ''' "EXCEL.EXE". On Error Resume Next skips processes whose modules can't be read. Exit For
    ''' leaves only the module loop, so the scan goes on, but the flag stays True once set.
    ''' </summary>
    Friend Function isExcelRunning() As Boolean
        On Error Resume Next
        Dim bIsRunning As Boolean = False
        Dim pMod As ProcessModule

        For Each p As Process In Process.GetProcesses(".")
            For Each pMod In p.Modules
                If Not pMod Is Nothing Then 'if we're handling the main module
                    If pMod.ModuleName.ToLower.Contains("excel") And pMod.ModuleName.ToLower.Contains(".exe") Then
                        bIsRunning = True
                        Exit For
                    End If
                End If
            Next
        Next
        Return bIsRunning
    End Function
    ''' <summary>
    ''' Scores what is found in the settings folder: 2 for license.xml and 3 for a user.dat that
    ''' decrypts and parses, which also loads g_Settings. A license only gives 2 and returns True.
    ''' An unreadable user.dat alone gives 0 and returns False.
    ''' </summary>
    Friend Function priorAppInstall(ByRef g_setFold As String) As Boolean
        Dim iFcnt As Integer = 0
        'license section
        If File.Exists(g_setFold & "\license.xml") Then
            Try
                iFcnt += 2
            Catch ex As Exception

            End Try
        End If
        'user section
        If File.Exists(g_setFold & "\user.dat") Then
            Try
                g_Settings = ReadSettingsFromFile(g_setFold & "\user.dat")
                iFcnt += 3
            Catch ex As Exception
                'ignore exceptions
            End Try
        End If

        If iFcnt > 0 Then
            Return True
        Else
            g_slicTryCnt = "00"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reverses createSettingsFile: DPAPI machine-scope unprotect, then symmetric decryption keyed
    ''' by the machine ID, then ProtectedMemory unprotect of the buffer, then XML parsing. Any
    ''' failure, including a missing file, becomes the same ApplicationException.
    ''' </summary>
    Friend Function ReadSettingsFromFile(ByVal sSetFile As String) As Dictionary(Of String, String)
        Dim g_msDecr As MemoryStream
        Dim dicSettings As New Dictionary(Of String, String)

        Try
            If File.Exists(sSetFile) Then
                'generate hash key
                Dim ss As New SecureString
                For Each c As Char In generateMachineID()
                    ss.AppendChar(c)
                Next

                'decrypt settings
                clsSymmetricEncr.AlgorithmName = "RIJNDAEL"
                clsSymmetricEncr.gSalt = "REPLACE_WITH_SALT"
                g_msDecr = clsSymmetricEncr.DecryptString2(ProtectedData.Unprotect(File.ReadAllBytes(sSetFile), Nothing, DataProtectionScope.LocalMachine), Nothing, ss, Nothing, 0)

                'unprotect by same user process
                ProtectedMemory.Unprotect(g_msDecr.GetBuffer, MemoryProtectionScope.SameLogon)

                'read XML file
                Dim doc As New XmlDocument With {.PreserveWhitespace = True, .XmlResolver = Nothing}

                ' Drops one leading character before parsing; the XmlWriter used in
                ' createSettingsFile emits a UTF-8 byte-order mark by default.
                doc.LoadXml(Encoding.UTF8.GetString(g_msDecr.ToArray()).Remove(0, 1).Trim)

                ' Each child element of settings sits on its own line because the writer indents,
                ' and each line is cut apart by index arithmetic.
                Dim g_sVal() As String = doc.GetElementsByTagName("settings").Item(0).InnerXml.Trim().Split(Environment.NewLine)
                For Each sEntry As String In g_sVal
                    ' For "<TryCnt>00</TryCnt>", '>' is at 7 and "</" at 10, so the key is
                    ' Substring(1, 6) = "TryCnt" and the value is Substring(8, 2) = "00". A
                    ' repeated element throws on Add.
                    dicSettings.Add(sEntry.Trim.Substring(sEntry.Trim.IndexOf("<") + 1, sEntry.Trim.IndexOf(">") - 1), sEntry.Trim.Substring(sEntry.Trim.IndexOf(">") + 1, sEntry.Trim.IndexOf("</") - sEntry.Trim.IndexOf(">") - 1))
                Next

                g_msDecr.Flush()
                g_msDecr.Dispose()
            Else
                Throw New ApplicationException("Unable to read your xCELLhash settings file. [101]")
            End If
            Return dicSettings
        Catch ex As Exception
            Throw New ApplicationException("Unable to read your xCELLhash settings file. [101]")
        End Try
    End Function
    ''' <summary>
    ''' Builds the settings XML in memory, protects the buffer for the current logon session,
    ''' encrypts it with a key derived from the machine ID, wraps it with machine-scope DPAPI and
    ''' overwrites the file. ReadSettingsFromFile must undo these steps in reverse order.
    ''' </summary>
    Friend Sub createSettingsFile(ByVal sSetFile As String)
        Dim ss As SecureString
        Dim rtnVal() As Byte

        Try
            'create binary file
            Using createFile As FileStream = File.Create(sSetFile)
            End Using

            'generate hash for decryption
            clsSymmetricEncr.AlgorithmName = "RIJNDAEL"
            clsSymmetricEncr.gSalt = "REPLACE_WITH_SALT"
            Dim msWriteXmlTo As New MemoryStream
            Dim writerSettings As New XmlWriterSettings With {.Indent = True}
            Using writer As XmlWriter = XmlWriter.Create(msWriteXmlTo, writerSettings)
                'write my settings
                writer.WriteStartDocument(True)
                writer.WriteStartElement("root")
                writer.WriteStartElement("settings")
                writer.WriteStartElement("TryCnt")
                writer.WriteString(g_slicTryCnt)
                writer.WriteEndElement()
                writer.WriteStartElement("LicType")
                writer.WriteString("Trial")
                writer.WriteEndElement()
                writer.WriteStartElement("TransID")
                writer.WriteString("")
                writer.WriteEndElement()
                writer.WriteStartElement("FileCreateDate")
                writer.WriteString(File.GetCreationTime(sSetFile).ToString)
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndDocument()
                writer.Close()
            End Using

            'generate hash key for machine specific encryption
            ss = New SecureString
            For Each c As Char In generateMachineID()
                ss.AppendChar(c)
            Next
            ' ProtectedMemory needs a length that is a multiple of 16. Setting Capacity resizes
            ' GetBuffer to exactly this size, e.g. capacity 500 gives (31 + 1) * 16 = 512. At
            ' least one extra block is always added.
            msWriteXmlTo.Capacity = ((CInt(msWriteXmlTo.Capacity / 16) + 1) * 16)

            'encrypt our file
            ProtectedMemory.Protect(msWriteXmlTo.GetBuffer, MemoryProtectionScope.SameLogon)
            rtnVal = clsSymmetricEncr.EncryptString2(msWriteXmlTo, Nothing, ss, 0)
            msWriteXmlTo.Flush()
            msWriteXmlTo.Dispose()

            'write encr file
            File.WriteAllBytes(sSetFile, ProtectedData.Protect(rtnVal, Nothing, DataProtectionScope.LocalMachine))
        Catch ex As Exception
            Throw New System.Exception("SETTING FILE FAILURE")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only if a value name under the Installer\Assemblies\Global key starts with the
    ''' name and contains the version text; both checks ignore case. A missing key throws on the
    ''' null access and gives False.
    ''' </summary>
    Private Function checkRequiredAssembly(ByVal strAssemblyToCheck As String, ByVal strMajorVersion As String) As Boolean
        Dim RESULTS As Boolean = False

        Try
            Dim value_names() As String = ClassesRoot.OpenSubKey("Installer\Assemblies\Global", False).GetValueNames()
            For Each enum_value_name In value_names
                If enum_value_name.ToLower.StartsWith(strAssemblyToCheck.ToLower) Then
                    If enum_value_name.ToLower.Contains(strMajorVersion.ToLower) Then
                        RESULTS = True
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            RESULTS = False
        End Try
        Return RESULTS
    End Function

    ''' <summary>
    ''' Base64 of machine-scope DPAPI output, which any account on the same machine can reverse with
    ''' unprotectData.
    ''' </summary>
    Private Function protectData(ByVal strClearString As String) As String
        Return Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(strClearString), Nothing, DataProtectionScope.LocalMachine))
    End Function
    Private Function unprotectData(ByVal strEncryptedString As String) As Object
        ' With Resume Next, a failing step leaves t unchanged and the remaining steps still run.
        On Error Resume Next
        Dim t() As Byte
        t = Convert.FromBase64String(strEncryptedString)
        t = ProtectedData.Unprotect(t, Nothing, DataProtectionScope.LocalMachine)
        Return Text.Encoding.UTF8.GetString(t)
    End Function
    Friend Sub Set_Folder_Permissions(ByVal strFolder As String)
        Try
            ' Get a DirectorySecurity object that represents the 
            ' current security settings.
            Dim dSecurity As DirectorySecurity = Directory.GetAccessControl(strFolder, AccessControlSections.Access)
            ' The identifier passed as domain does not matter for a built-in group SID.
            Dim sidNull As New SecurityIdentifier("S-1-0-0")
            Dim sidUsers As New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, sidNull)
            ' ObjectInherit applies the rule to files in the folder but not to subfolders.
            Dim accRule As New FileSystemAccessRule(sidUsers, FileSystemRights.Modify, InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
            dSecurity.AddAccessRule(accRule)
            Directory.SetAccessControl(strFolder, dSecurity)
        Catch ex As Exception
            Throw New Exception("SETPERM FAILURE")
        End Try
    End Sub
    ''' <summary>
    ''' Returns False for any failure, including no network and cancelled proxy credentials; the
    ''' result of the web request itself is not checked.
    ''' </summary>
    Friend Function webRegister(ByVal sTransID As String) As Boolean
        Try
            If Not CheckConnection() Then
                Throw New System.Exception("Network connection not found.")
            End If

            'check to see if proxy access is needed
            Dim sProxyServer As String = checkProxyServer()
            ' When no proxy is found, element 1 stays Nothing and is passed along as such.
            Dim sProxySettings(1) As String
            Dim sProxyUser As String = Nothing
            Dim sProxyPass As String = Nothing
            If sProxyServer IsNot Nothing Then
                ' The proxy text is read as "server,flag"; only the flag AUTHENTICATE asks the
                ' user for credentials.
                sProxySettings = sProxyServer.Split(","c)
                If sProxySettings(1) = "AUTHENTICATE" Then
                    MsgBox("xCELLhash needs to connect to the Internet to complete installation.", MsgBoxStyle.OkOnly, g_sAppName)
                    Dim f As New frmProxyAuth With {.PassedText = sProxySettings(0)}
                    f.ShowDialog()
                    ' The form returns "user,password", or text starting with CANCEL.
                    Dim g_sCred() As String = f.PassedText.Split(",")
                    If g_sCred(0).Equals("CANCEL") Then
                        Throw New System.Exception("Proxy Credentials Cancelled.")
                    Else
                        sProxyUser = g_sCred(0)
                        sProxyPass = g_sCred(1)
                    End If
                End If
            End If

            'submit web request
            getWebRequest("http://downloads.quadedorcorp.example/thankyou.html?MID=" & generateMachineID().Replace("-", "") & g_sAppName.Substring(5, 3).ToUpper, False, "GET", Nothing, "Mozilla/5.0 (compatible; MSIE 9.0; Windows NT 6.1; Trident/5.0)", sProxyUser, sProxyPass, sProxySettings(1))

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module

' Stand-in for System.IO.Directory where setup uses folder ACLs, which Mono does not support:
' GetAccessControl gives a new DirectorySecurity, and SetAccessControl grants each Allow rule's
' write rights as Unix mode bits on the folder and its files. The rest hands on to System.IO.
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal

Friend Class Directory
    <DllImport("libc", SetLastError:=True)>
    Private Shared Function chmod(ByVal path As String, ByVal mode As UInteger) As Integer
    End Function

    Friend Shared Function CreateDirectory(ByVal path As String) As IO.DirectoryInfo
        Return IO.Directory.CreateDirectory(path)
    End Function

    Friend Shared Sub Delete(ByVal path As String, ByVal recursive As Boolean)
        IO.Directory.Delete(path, recursive)
    End Sub

    Friend Shared Function GetFiles(ByVal path As String) As String()
        Return IO.Directory.GetFiles(path)
    End Function

    Friend Shared Function GetAccessControl(ByVal path As String, ByVal includeSections As AccessControlSections) As DirectorySecurity
        Return New DirectorySecurity()
    End Function

    Friend Shared Sub SetAccessControl(ByVal path As String, ByVal directorySecurity As DirectorySecurity)
        For Each rule As FileSystemAccessRule In directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
            If rule.AccessControlType = AccessControlType.Allow AndAlso (rule.FileSystemRights And FileSystemRights.Write) <> 0 Then
                chmod(path.Replace("\", "/"), &O777)
                For Each sFile As String In IO.Directory.GetFiles(path)
                    chmod(sFile.Replace("\", "/"), &O666)
                Next
            End If
        Next
    End Sub
End Class

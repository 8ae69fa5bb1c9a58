''' <summary>
''' Asks for the credentials of the proxy server in PassedText. On closing, PassedText becomes
''' "user,password" after OK, or "CANCEL".
''' </summary>
Public Class frmProxyAuth
    Public PassedText As String

    Private Sub frmProxyAuth_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        lblServer.Text = "Proxy server: " & PassedText
    End Sub

    Private Sub frmProxyAuth_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        PassedText = If(DialogResult = DialogResult.OK, txtUser.Text & "," & txtPass.Text, "CANCEL")
    End Sub
End Class

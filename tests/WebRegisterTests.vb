Imports System.Net
Imports System.Net.Sockets
Imports Xunit

Public Class WebRegisterTests
    ''' <summary>
    ''' Binding to port 0 lets the OS pick a free port, which is released for the test's own server.
    ''' </summary>
    Private Shared Function freePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    <Fact>
    Public Sub RegistersTheMachineIdThroughTheSystemProxy()
        Dim port As Integer = freePort()
        Using regServer As Process = startStandIn("RegServer.exe", port.ToString())
            ' Pointing http_proxy at the local server routes webRegister's request through it.
            Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port)
            Try
                Assert.True(webRegister("T-42"))
            Finally
                ' Closing its input lets the server exit after the request.
                regServer.StandardInput.Close()
            End Try
            ' The server prints the MID it received: the machine ID without dashes, followed by
            ' HAS.
            Assert.Equal(generateMachineID().Replace("-", "") & "HAS", regServer.StandardOutput.ReadLine())
            regServer.WaitForExit()
        End Using
    End Sub

    <Fact>
    Public Sub FailsWhenTheProxyDoesNotAnswer()
        ' Nothing listens on this port, so the request fails and webRegister returns False.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & freePort())
        Assert.False(webRegister("T-42"))
    End Sub

    ' Starts a stand-in program from the test's folder under Mono; it runs until its input closes.
    Friend Shared Function startStandIn(ByVal sProgram As String, Optional ByVal sArguments As String = "") As Process
        ' Runs the program under mono with input and output redirected; it stops when its input
        ' closes.
        Return Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sProgram) & """ " & sArguments) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
    End Function
End Class

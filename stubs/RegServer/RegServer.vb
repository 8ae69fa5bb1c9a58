' Stand-in for the proxy between setup and the maker's web site, and for the site's registration
' page, which this machine cannot reach. It listens on 127.0.0.1 at the port given first on its
' command line; where "user:password" follows, a request without those proxy credentials gets 407.
' A GET for /thankyou.html answers 200 and prints the MID it received; any other path gets 404.
' It runs until its standard input ends.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module RegServer
    Private sCredentials As String

    Sub Main(ByVal args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        If args.Length > 1 Then sCredentials = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(args(1)))
        listener.Start()
        Dim server As New Thread(Sub() serve(listener)) With {.IsBackground = True}
        server.Start()
        Console.In.ReadToEnd()
        listener.Stop()
    End Sub

    Private Sub serve(ByVal listener As TcpListener)
        Do
            Try
                Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream(), reader As New StreamReader(stream)
                    Dim sRequest() As String = reader.ReadLine().Split(" "c)
                    Dim sAuthorization As String = Nothing
                    Dim sHeader As String = reader.ReadLine()
                    Do While sHeader <> ""
                        If sHeader.StartsWith("Proxy-Authorization:", StringComparison.OrdinalIgnoreCase) Then sAuthorization = sHeader.Substring(20).Trim()
                        sHeader = reader.ReadLine()
                    Loop
                    Dim requestUri As New Uri(sRequest(1))
                    Dim sStatus As String = "404 Not Found", sHeaders As String = "", sBody As String = ""
                    If sCredentials IsNot Nothing AndAlso sAuthorization <> sCredentials Then
                        sStatus = "407 Proxy Authentication Required"
                        sHeaders = "Proxy-Authenticate: Basic realm=""proxy""" & vbCrLf
                    ElseIf sRequest(0) = "GET" AndAlso requestUri.AbsolutePath = "/thankyou.html" Then
                        Console.WriteLine(requestUri.Query.TrimStart("?"c).Split("&"c).FirstOrDefault(Function(p) p.StartsWith("MID="))?.Substring(4))
                        sStatus = "200 OK"
                        sBody = "<html><body>Thank you for registering.</body></html>"
                    End If
                    Dim bResponse As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & sStatus & vbCrLf & sHeaders & "Content-Length: " & sBody.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & sBody)
                    stream.Write(bResponse, 0, bResponse.Length)
                End Using
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
        Loop
    End Sub
End Module

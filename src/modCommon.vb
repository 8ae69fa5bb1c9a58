Imports System.IO
Imports System.Net
Imports System.Security.Cryptography

Module modCommon
    Private Const g_sSiteUrl As String = "http://downloads.quadedorcorp.example/"

    ''' <summary>
    ''' The same ID on every call on one machine: its name and processor count, hashed, as hex
    ''' pairs joined by "-".
    ''' </summary>
    Friend Function generateMachineID() As String
        Using md5Hash As MD5 = MD5.Create()
            Return BitConverter.ToString(md5Hash.ComputeHash(Text.Encoding.UTF8.GetBytes(Environment.MachineName & Environment.ProcessorCount)))
        End Using
    End Function

    Friend Function CheckConnection() As Boolean
        Return NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
    End Function

    ''' <summary>
    ''' Nothing where the system proxy bypasses the site; else "host:port,AUTHENTICATE" where the
    ''' proxy answers a first request with 407, or "host:port,NONE".
    ''' </summary>
    Friend Function checkProxyServer() As String
        Dim siteUri As New Uri(g_sSiteUrl)
        Dim proxy As IWebProxy = WebRequest.GetSystemWebProxy()
        If proxy.IsBypassed(siteUri) Then Return Nothing
        Dim sProxy As String = proxy.GetProxy(siteUri).Authority
        Dim request As WebRequest = WebRequest.Create(siteUri)
        request.Proxy = proxy
        Try
            request.GetResponse().Close()
        Catch ex As WebException When ex.Response IsNot Nothing
            If CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.ProxyAuthenticationRequired Then
                Return sProxy & ",AUTHENTICATE"
            End If
        End Try
        Return sProxy & ",NONE"
    End Function

    ''' <summary>
    ''' Sends the request through the system proxy, with the proxy credentials where the flag is
    ''' AUTHENTICATE, and returns the response body. Errors are left to the caller.
    ''' </summary>
    Friend Function getWebRequest(ByVal sUrl As String, ByVal bKeepAlive As Boolean, ByVal sMethod As String, ByVal sPostData As String, ByVal sUserAgent As String, ByVal sProxyUser As String, ByVal sProxyPass As String, ByVal sProxyFlag As String) As String
        Dim request As HttpWebRequest = WebRequest.Create(sUrl)
        request.KeepAlive = bKeepAlive
        request.Method = sMethod
        request.UserAgent = sUserAgent
        request.Proxy = WebRequest.GetSystemWebProxy()
        If sProxyFlag = "AUTHENTICATE" Then
            request.Proxy.Credentials = New NetworkCredential(sProxyUser, sProxyPass)
        End If
        If sPostData IsNot Nothing Then
            Dim bData As Byte() = Text.Encoding.UTF8.GetBytes(sPostData)
            request.ContentType = "application/x-www-form-urlencoded"
            Using requestStream As Stream = request.GetRequestStream()
                requestStream.Write(bData, 0, bData.Length)
            End Using
        End If
        Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function
End Module

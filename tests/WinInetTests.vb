''' <summary>
''' cWinInet against an HttpListener on 127.0.0.1 started here. It records the last request's
''' method, headers and body, and answers 404 for /missing, 201 for a PUT, else "page PATH".
''' </summary>
Public Class WinInetTests

    ''' <summary>
    ''' The listener thread writes these fields on each request and the tests read them. Both are
    ''' set before the response is closed, so they are in place by the time the client call returns.
    ''' </summary>
    Private Shared m_oLast As Net.HttpListenerRequest
    Private Shared m_szBody As String
    ' host and port without a scheme, as cService's URLs are
    Private Shared ReadOnly m_szHost As String = StartServer()
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test uses its own cWinInet.
    ''' </summary>
    Private ReadOnly m_oInet As New albeVex.cWinInet

    Private Shared Function StartServer() As String
        ' Port 0 lets the system choose a free port. It is released so the HttpListener can bind
        ' to it with an explicit prefix.
        Dim oPort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oPort.Start()
        Dim szHost As String = "127.0.0.1:" & CType(oPort.LocalEndpoint, Net.IPEndPoint).Port
        oPort.Stop()
        Dim oServer As New Net.HttpListener
        oServer.Prefixes.Add("http://" & szHost & "/")
        oServer.Start()
        Dim oThread As New Threading.Thread(
            Sub()
                ' GetContext blocks until the next request. As a background thread, the endless
                ' loop does not keep the test process alive.
                Do
                    Dim ctx As Net.HttpListenerContext = oServer.GetContext()
                    ' The body is read before the response is written, so a POST or PUT body is
                    ' captured.
                    m_szBody = New IO.StreamReader(ctx.Request.InputStream).ReadToEnd
                    m_oLast = ctx.Request
                    ' The path is checked first, so a PUT to "/missing" still gets 404. Any other
                    ' PUT gets 201, and everything else gets 200.
                    ctx.Response.StatusCode = If(ctx.Request.Url.AbsolutePath = "/missing", 404, If(ctx.Request.HttpMethod = "PUT", 201, 200))
                    ' For example, "/b" answers "page /b".
                    Dim data() As Byte = Text.Encoding.UTF8.GetBytes("page " & ctx.Request.Url.AbsolutePath)
                    ctx.Response.OutputStream.Write(data, 0, data.Length)
                    ctx.Response.Close()
                Loop
            End Sub) With {.IsBackground = True}
        oThread.Start()
        Return szHost
    End Function

    <Fact>
    Public Sub GetToFileAndToBuffer()
        Dim szFile As String = IO.Path.GetTempFileName, szBuffer As String = ""
        Assert.Equal(200, m_oInet.GetURLAsFile(m_szHost & "/alaredun.ini", szFile))
        Assert.Equal("page /alaredun.ini", IO.File.ReadAllText(szFile))
        Assert.Equal(200, m_oInet.getURLAsBuffer("http://" & m_szHost & "/b", szBuffer))
        Assert.Equal("page /b", szBuffer)
        Assert.Equal("GET", m_oLast.HttpMethod)
    End Sub

    <Fact>
    Public Sub PostWithHeader()
        Dim szBuffer As String = ""
        ' Both headers go in as one CRLF-separated string, and the server is expected to see them
        ' as two separate headers.
        Assert.Equal(200, m_oInet.PostUrlAsBuffer(m_szHost & "/post", "a=1&b=2", szBuffer, "Content-Type: text/plain" & vbCrLf & "X-Tool: sched"))
        Assert.Equal("page /post", szBuffer)
        Assert.Equal("POST", m_oLast.HttpMethod)
        Assert.Equal("a=1&b=2", m_szBody)
        Assert.Equal("text/plain", m_oLast.ContentType)
        Assert.Equal("sched", m_oLast.Headers("X-Tool"))
    End Sub

    <Fact>
    Public Sub PutWithUserAndPassword()
        Dim szFile As String = IO.Path.GetTempFileName
        IO.File.WriteAllText(szFile, "tool data")
        Assert.Equal(201, m_oInet.PutUrlFromFile(m_szHost & "/up/tool.ini", szFile, "bob", "secret"))
        Assert.Equal("PUT", m_oLast.HttpMethod)
        Assert.Equal("tool data", m_szBody)
        ' The expected header is Basic followed by the Base64 of user and password joined by a
        ' colon, encoded as UTF-8.
        Assert.Equal("Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("bob:secret")), m_oLast.Headers("Authorization"))
    End Sub

    <Fact>
    Public Sub MissingPageAndUnknownHost()
        ' szIP starts non-empty so the final assert proves the failed lookup cleared it.
        Dim szFile As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N")), szIP As String = "x"
        Assert.Equal(404, m_oInet.GetURLAsFile(m_szHost & "/missing", szFile))
        ' A 404 is expected to leave no file behind.
        Assert.False(IO.File.Exists(szFile))
        ' The .invalid domain is reserved and never resolves.
        Assert.Equal(12007, m_oInet.GetURLAsFile("nohost.invalid/alaredun.ini", szFile))
        Assert.Equal(albeVex.cWinInet.WSA.WSAHOST_NOT_FOUND, m_oInet.GetHostByName("nohost.invalid", szIP))
        Assert.Equal("", szIP)
    End Sub

    <Fact>
    Public Sub PingAndLookUpLocalhost()
        ' nMs starts at -1 so the range check proves Ping set it.
        Dim szIP As String = "", lIP As Net.IPAddress = Nothing, nMs As Integer = -1
        Assert.Equal(albeVex.cWinInet.WSA.WSANOERROR, m_oInet.GetHostByName("localhost", szIP, lIP))
        Assert.Equal("127.0.0.1", szIP)
        Assert.Equal(Net.IPAddress.Loopback, lIP)
        szIP = ""
        Assert.True(m_oInet.Ping("localhost", nMs, szIP))
        Assert.Equal("127.0.0.1", szIP)
        Assert.InRange(nMs, 0, 3000)
    End Sub

End Class

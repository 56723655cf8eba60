''' <summary>
''' Stand-in for the KRF hosts that serve albeVex cService's redundancy lists, and for the contract
''' service that a list names; the real hosts can't be had. An HttpListener on 127.0.0.1 answers a
''' GET with the file of that path under its folder (404 where there is none), and a POST, a
''' contract check, with CT_CONTRACTMISSING (-2): it holds no contracts, so it refuses every
''' customer. The program folder's hosts file points the KRF host names at Host.
''' </summary>
Public Class KrfServer

    Private ReadOnly m_oListener As New Net.HttpListener
    Private ReadOnly m_szFolder As String

    ''' <summary>
    ''' "127.0.0.1:port", the address the hosts file gives the KRF host names.
    ''' </summary>
    Public ReadOnly Property Host As String

    ' serves szFolder on 127.0.0.1:nPort, a free port where nPort is 0
    Public Sub New(ByVal szFolder As String, Optional ByVal nPort As Integer = 0)
        m_szFolder = IO.Path.GetFullPath(szFolder)
        If nPort = 0 Then
            Dim oPort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            oPort.Start()
            nPort = CType(oPort.LocalEndpoint, Net.IPEndPoint).Port
            oPort.Stop()
        End If
        Host = "127.0.0.1:" & nPort
        m_oListener.Prefixes.Add("http://" & Host & "/")
        m_oListener.Start()
        Dim oThread As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        oThread.Start()
    End Sub

    Private Sub Serve()
        Dim ctx As Net.HttpListenerContext
        Dim data() As Byte
        Do
            Try
                ctx = m_oListener.GetContext()
            Catch ex As Exception
                Exit Do ' stopped
            End Try
            Dim szFile As String = IO.Path.GetFullPath(IO.Path.Combine(m_szFolder, Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath).TrimStart("/"c)))
            If ctx.Request.HttpMethod = "POST" Then
                data = Text.Encoding.ASCII.GetBytes("-2")
            ElseIf szFile.StartsWith(m_szFolder) AndAlso IO.File.Exists(szFile) Then
                data = IO.File.ReadAllBytes(szFile)
            Else
                ctx.Response.StatusCode = 404
                data = New Byte() {}
            End If
            ctx.Response.OutputStream.Write(data, 0, data.Length)
            ctx.Response.Close()
        Loop
    End Sub

    Public Sub [Stop]()
        m_oListener.Stop()
    End Sub

End Class

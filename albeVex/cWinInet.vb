Imports System.Runtime.InteropServices

''' <summary>
''' Sealed holder for the Win32 declarations and their wrappers. A class-level Const with no access
''' modifier is Private, so the constants below are not visible outside this class.
''' </summary>
Public NotInheritable Class cWinInet
    ' error levels
    Const SOCKET_ERROR = -1
    ''' <summary>
    ''' WinInet error codes, returned by the GET, POST and PUT members where no HTTP answer came.
    ''' </summary>
    Const ERROR_INTERNET_TIMEOUT = 12002
    Const ERROR_INTERNET_NAME_NOT_RESOLVED = 12007
    Const ERROR_INTERNET_CANNOT_CONNECT = 12029
    Const ERROR_INTERNET_CONNECTION_ABORTED = 12030
    Const ERROR_INTERNET_SECURITY_CHANNEL_ERROR = 12157
    Const HTTP_STATUS_OK = 200
    Const FORM_HEADER = "Content-Type: application/x-www-form-urlencoded"
    Const PING_TIMEOUT = 3000
    ''' <summary>
    ''' The low byte is the major version and the high byte the minor, so &amp;H202 requests Winsock
    ''' 2.2.
    ''' </summary>
    Const WS_VERSION_REQD = &H202s
    ''' <summary>
    ''' Error codes that WSAStartup returns directly, not through WSAGetLastError.
    ''' </summary>
    Const WSASYSNOTREADY = 10091
    Const WSAVERNOTSUPPORTED = 10092
    Const WSAEINPROGRESS = 10036
    Const WSAEPROCLIM = 10067
    Const WSAEFAULT = 10014
    ''' <summary>
    ''' These make 257 and 129: the Winsock text lengths plus one character for the terminating
    ''' null, which ByValTStr counts in SizeConst.
    ''' </summary>
    Const WSADESCRIPTION_LEN = 256s + 1
    Const WSASYS_STATUS_LEN = 128S + 1
    Const MAX_PATH As Short = 260
    ''' <summary>
    ''' Field order and widths must match the native layout byte for byte. Dim fields in a Structure
    ''' are Public.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)> Public Structure WSADATA
        Dim wVersion As Short
        Dim wHighVersion As Short
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, _
            SizeConst:=WSADESCRIPTION_LEN)> Public szDescription As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, _
            SizeConst:=WSASYS_STATUS_LEN)> Public szSystemStatus As String
        Dim iMaxSockets As Short
        Dim iMaxUdpDg As Short
        Dim lpVendorInfo As IntPtr
    End Structure
    ''' <summary>
    ''' Codes returned by GetHostByName, with WSANOERROR (0) meaning success. For example
    ''' WSAENETDOWN is 10050, WSAHOST_NOT_FOUND 11001, WSATRY_AGAIN 11002 and WSANO_DATA 11004.
    ''' </summary>
    Public Enum WSA
        WSANOERROR = 0
        WSABASEERR = 10000
        WSAENETDOWN = (WSABASEERR + 50)
        WSAHOST_NOT_FOUND = (WSABASEERR + 1001)
        ''' <summary>
        ''' This is the same 10014 as the private WSAEFAULT constant, so keep the two in step.
        ''' </summary>
        WSAEFAULT = (WSABASEERR + 14)
        WSATRY_AGAIN = (WSABASEERR + 1002)
        WSANO_DATA = (WSABASEERR + 1004)
    End Enum

    ' structure used to hold data for ping calls to the icmp.dll
    <StructLayout(LayoutKind.Sequential, pack:=1)> Private Structure IP_OPTION_INFORMATION
        ''' <summary>
        ''' TTL limits how many hops the echo request may cross.
        ''' </summary>
        Dim TTL As Byte
        Dim Tos As Byte
        Dim flags As Byte
        Dim OptionsSize As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=129)> Public OptionsData As String
    End Structure

    ' structure used to hold data for ping calls to the icmp.dll
  <StructLayout(LayoutKind.Sequential, pack:=1)> Private Structure ICMP_ECHO_REPLY
        ''' <summary>
        ''' The four octets of the replying IPv4 address, in wire order.
        ''' </summary>
        Dim Address1 As Byte
        Dim Address2 As Byte
        Dim Address3 As Byte
        Dim Address4 As Byte
        ''' <summary>
        ''' A Status of 0 means the echo succeeded. RoundTripTime is in milliseconds.
        ''' </summary>
        Dim Status As Integer
        Dim RoundTripTime As Integer
        Dim DataSize As Short
        Dim Reserved As Short
        ''' <summary>
        ''' Inline buffer of 250 characters. The ReplySize passed to IcmpSendEcho must not exceed
        ''' this structure's marshalled size, because the native side writes up to ReplySize bytes
        ''' into it.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=250)> Public Data As String
        Dim Options As IP_OPTION_INFORMATION
    End Structure


    ' ICMP library functions for use with ping
    <System.Runtime.InteropServices.DllImportAttribute("icmp.dll", SetLastError:=True, _
     EntryPoint:="IcmpCreateFile", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> Private Shared Function IcmpCreateFile() As System.IntPtr
    End Function
    ''' <summary>
    ''' Each handle from IcmpCreateFile must be closed here exactly once, including after a failed
    ''' send.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("icmp.dll", SetLastError:=True, _
     EntryPoint:="IcmpCloseHandle", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> Private Shared Function IcmpCloseHandle(ByVal hIcmp As System.IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' DestAddress is an IPv4 address in network byte order, and TimeOut is in milliseconds.
    ''' RequestSize is a byte count, but CharSet.Auto marshals RequestData as two-byte characters on
    ''' NT-based Windows.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("icmp.dll", SetLastError:=True, _
     EntryPoint:="IcmpSendEcho", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> Private Shared Function IcmpSendEcho(ByVal IcmpHandle As System.IntPtr, ByVal DestAddress As Integer, ByVal RequestData As String, ByVal RequestSize As Short, ByRef RequestOptns As IP_OPTION_INFORMATION, ByRef ReplyBuffer As ICMP_ECHO_REPLY, ByVal ReplySize As Integer, ByVal TimeOut As Integer) As Boolean
    End Function

    ' Windows Socket library functions
    <System.Runtime.InteropServices.DllImportAttribute("wsock32.dll", SetLastError:=True, _
     EntryPoint:="WSACleanup", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> Private Shared Function WSACleanup() As Integer
        'Cleanup the socket session.
    End Function
    ''' <summary>
    ''' Returns 0 on success. Each success must be matched by one WSACleanup call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("wsock32.dll", SetLastError:=True, _
     EntryPoint:="WSAStartup", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> Public Shared Function WSAStartup(ByVal wVersionRequested As Short, ByRef lpWSAData As WSADATA) As Integer
        'Open a socket connection.
    End Function
    ''' <summary>
    ''' dwHostLen must not exceed szHost's capacity, since the native call writes up to that many
    ''' bytes. Returns 0 on success or SOCKET_ERROR on failure.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("wsock32.dll", SetLastError:=True, _
     EntryPoint:="gethostname", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> Private Shared Function GetHostName(ByVal szHost As System.Text.StringBuilder, ByVal dwHostLen As Integer) As Integer
    End Function

    ' Windows Internet library function
    <Flags()> Public Enum InternetConnectionState
        ' Local system uses a modem to connect to the Internet.
        INTERNET_CONNECTION_MODEM = &H1
        ' Local system uses a LAN to connect to the Internet.
        INTERNET_CONNECTION_LAN = &H2
        ' Local system uses a proxy server to connect to the Internet.
        INTERNET_CONNECTION_PROXY = &H4
        ' Local system has RAS installed.
        INTERNET_RAS_INSTALLED = &H10
        ' Local system is in offline mode.
        ' This value is available on Internet Explorer version 3.0 and later.
        INTERNET_CONNECTION_OFFLINE = &H20
        ' Local system has a valid connection to the Internet,
        ' but it might or might not be currently connected.
        ' This value is available on Internet Explorer version 4.0 and later.
        INTERNET_CONNECTION_CONFIGURED = &H40
    End Enum
    ''' <summary>
    ''' reserved must be 0. flags receives a mask of InternetConnectionState bits, so test each bit
    ''' with And; for example &amp;H12 is LAN plus RAS installed.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("wininet.dll", SetLastError:=True, _
     EntryPoint:="InternetGetConnectedState", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> Private Shared Function InternetGetConnectedState(ByRef flags As Integer, ByVal reserved As Integer) As Boolean
        'the InternetGetConnectedState function returns a boolean
        'flag to indicate whether the local system has
        'a valid connection to the Internet.
    End Function

    ' status callback with generic data parameters: after each request the HTTP status or error
    ' code, the URL and the count of bytes received; a Winsock error code and its text
    Public Event Status(ByRef code As Integer, ByRef data1 As Object, _
        ByRef data2 As Object, ByRef data3 As Object)


    Private _eLog As cLog


    ''' <summary>
    ''' Sends one request and reads the whole answer into response. A URL without a scheme takes
    ''' http://, or https:// when bSSL. Returns the HTTP status code, or a WinInet error code where
    ''' no answer came.
    ''' </summary>
    Private Function SendRequest(ByVal szMethod As String, ByVal url As String, ByVal bSSL As Boolean, ByVal data() As Byte, _
        ByVal szHeader As String, ByVal user As String, ByVal pass As String, ByRef response() As Byte) As Integer
        Dim resp As Net.HttpWebResponse
        response = New Byte() {}
        If url.IndexOf("://") < 0 Then url = If(bSSL, "https://", "http://") & url
        Dim req As Net.HttpWebRequest = Net.WebRequest.Create(url)
        req.Method = szMethod
        If user <> "" Then req.Headers("Authorization") = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(user & ":" & pass))
        For Each szLine As String In szHeader.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim szName As String = szLine.Split(":"c)(0).Trim, szValue As String = szLine.Substring(szLine.IndexOf(":") + 1).Trim
            ' restricted headers such as Content-Type are set through their properties
            If Net.WebHeaderCollection.IsRestricted(szName) Then CallByName(req, szName.Replace("-", ""), CallType.Let, szValue) Else req.Headers(szName) = szValue
        Next
        Try
            If data IsNot Nothing Then
                Using oStream As IO.Stream = req.GetRequestStream()
                    oStream.Write(data, 0, data.Length)
                End Using
            End If
            resp = req.GetResponse()
        Catch ex As Net.WebException When ex.Response IsNot Nothing
            resp = ex.Response
        Catch ex As Net.WebException
            Select Case ex.Status
                Case Net.WebExceptionStatus.NameResolutionFailure
                    SendRequest = ERROR_INTERNET_NAME_NOT_RESOLVED
                Case Net.WebExceptionStatus.ConnectFailure
                    SendRequest = ERROR_INTERNET_CANNOT_CONNECT
                Case Net.WebExceptionStatus.Timeout
                    SendRequest = ERROR_INTERNET_TIMEOUT
                Case Net.WebExceptionStatus.SecureChannelFailure, Net.WebExceptionStatus.TrustFailure
                    SendRequest = ERROR_INTERNET_SECURITY_CHANNEL_ERROR
                Case Else
                    SendRequest = ERROR_INTERNET_CONNECTION_ABORTED
            End Select
            RaiseEvent Status(SendRequest, url, 0, Nothing)
            Exit Function
        End Try
        Using resp
            Dim oBody As New IO.MemoryStream
            resp.GetResponseStream().CopyTo(oBody)
            response = oBody.ToArray
            SendRequest = resp.StatusCode
        End Using
        RaiseEvent Status(SendRequest, url, response.Length, Nothing)
    End Function

    ' retrieve a URL directly to a file! the file is written only when the answer is 200 OK
    Public Function GetURLAsFile(ByVal url As String, ByVal szFileName As String) As Integer
        Dim data() As Byte = Nothing
        GetURLAsFile = SendRequest("GET", url, False, Nothing, "", "", "", data)
        If GetURLAsFile = HTTP_STATUS_OK Then IO.File.WriteAllBytes(szFileName, data)
    End Function

    ' stream from the web into a string
    Public Function getURLAsBuffer(ByVal url As String, ByRef szBuffer As String) As Integer
        Dim data() As Byte = Nothing
        getURLAsBuffer = SendRequest("GET", url, False, Nothing, "", "", "", data)
        szBuffer = Text.Encoding.UTF8.GetString(data)
    End Function

    Private Function PostBuffer(ByVal url As String, ByVal bSSL As Boolean, ByVal szPostData As String, ByRef buffer As String, ByVal szHeader As String) As Integer
        Dim data() As Byte = Nothing
        PostBuffer = SendRequest("POST", url, bSSL, Text.Encoding.UTF8.GetBytes(szPostData & ""), szHeader & "", "", "", data)
        buffer = Text.Encoding.UTF8.GetString(data)
    End Function

    Private Function PutFile(ByVal url As String, ByVal bSSL As Boolean, ByVal szFileName As String, ByVal user As String, ByVal pass As String) As Integer
        Return SendRequest("PUT", url, bSSL, IO.File.ReadAllBytes(szFileName), "", user, pass, Nothing)
    End Function


    ' the order is InitWinSock2, HostName, SocketsCleanup
    Public Function HostName() As String
        Return Net.Dns.GetHostName()
    End Function

    ' Return true iff the winsock initializes properly: a socket can be opened (nothing is sent)
    Public Function InitWinSock2() As Boolean
        Try
            Using oSocket As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)
            End Using
            Return True
        Catch ex As Net.Sockets.SocketException
            RaiseEvent Status(ex.ErrorCode, ex.Message, Nothing, Nothing)
            Return False
        End Try
    End Function

    ' everyone calling InitWinSock2 MUST call SocketsCleanup before the app terminates
    Public Sub SocketsCleanup()
        ' .NET starts and cleans up Winsock itself and InitWinSock2 keeps no socket open
    End Sub


    ' returns true IFF we are able to ping host
    Public Function Ping(ByRef host As String) As Boolean
        Return Ping(host, 0, "")
    End Function

    ' ping and return how many milliseconds the host took to respond & its IP address
    Public Function Ping(ByRef host As String, ByRef response_time As Integer, ByRef szIPAddress As String) As Boolean
        Dim lIP As Net.IPAddress = Nothing
        If GetHostByName(host, szIPAddress, lIP) <> WSA.WSANOERROR Then Return False
        Try
            Using oPing As New Net.NetworkInformation.Ping
                Dim oReply As Net.NetworkInformation.PingReply = oPing.Send(lIP, PING_TIMEOUT)
                response_time = oReply.RoundtripTime
                Return oReply.Status = Net.NetworkInformation.IPStatus.Success
            End Using
        Catch ex As Net.NetworkInformation.PingException
            Return False
        End Try
    End Function

    ' without a header the data is sent as a form
    Public Function PostUrlAsBuffer(ByVal url As String, ByVal szPostData As String, ByRef buffer As String) As Integer
        Return PostBuffer(url, False, szPostData, buffer, FORM_HEADER)
    End Function

    ' szHeader holds header lines, as "Name: value", separated by vbCrLf
    Public Function PostUrlAsBuffer(ByVal url As String, ByVal szPostData As String, ByRef buffer As String, ByVal szHeader As String) As Integer
        Return PostBuffer(url, False, szPostData, buffer, szHeader)
    End Function

    Public Function PostUrlAsBufferSSL(ByVal url As String, ByVal szPostData As String, ByRef buffer As String) As Integer
        Return PostBuffer(url, True, szPostData, buffer, FORM_HEADER)
    End Function

    Public Function PostUrlAsBufferSSL(ByVal url As String, ByVal szPostData As String, ByRef buffer As String, ByVal szHeader As String) As Integer
        Return PostBuffer(url, True, szPostData, buffer, szHeader)
    End Function


    ' used to delegate SSL
    Public Function PutUrlFromFileSSL(ByRef url As String, ByRef szFileName As String) As Integer
        Return PutFile(url, True, szFileName, "", "")
    End Function
    ''' <summary>
    ''' Unlike PutUrlFromFile, every argument here is ByRef, so the callee can overwrite the
    ''' caller's variables. Pass copies if they are reused.
    ''' </summary>
    Public Function PutUrlFromFileSSL(ByRef url As String, ByRef szFileName As String, ByRef user As String, ByRef pass As String) As Integer
        Return PutFile(url, True, szFileName, user, pass)
    End Function

    Public Function PutUrlFromFile(ByVal url As String, ByVal szFileName As String) As Integer
        Return PutFile(url, False, szFileName, "", "")
    End Function
    ' user and pass go as Basic authorization with the request
    Public Function PutUrlFromFile(ByVal url As String, ByVal szFileName As String, ByVal user As String, ByVal pass As String) As Integer
        Return PutFile(url, False, szFileName, user, pass)
    End Function

    Public Sub New()
    End Sub

    ' tries both the fast and the definitive ways: the fast way asks whether a network interface
    ' is up; with try_ping, this machine must also answer a ping by its own host name
    Public Function IsOnline(Optional ByRef try_ping As Boolean = False) As Boolean
        IsOnline = Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
        If IsOnline AndAlso try_ping Then IsOnline = Ping(HostName())
    End Function

    ' return true if we cannot resolve a host name (this machine's own)
    ' return false if we can resolve a host name
    Public Function IsDNSDown() As Boolean
        Return GetHostByName(HostName(), "") <> WSA.WSANOERROR
    End Function


    ' resolve hostname to IP with winsock
    Public Function GetHostByName(ByVal sHostName As String, ByRef sIP As String) As WSA
        Return GetHostByName(sHostName, sIP, Nothing)
    End Function
    ' the first IPv4 address, as gethostbyname gives
    Public Function GetHostByName(ByVal sHostName As String, ByRef sIP As String, ByRef lIP As System.Net.IPAddress) As WSA
        sIP = ""
        Try
            lIP = Array.Find(Net.Dns.GetHostAddresses(sHostName), Function(a) a.AddressFamily = Net.Sockets.AddressFamily.InterNetwork)
        Catch ex As Net.Sockets.SocketException
            Return ex.SocketErrorCode
        End Try
        If lIP Is Nothing Then Return WSA.WSANO_DATA
        sIP = lIP.ToString
        Return WSA.WSANOERROR
    End Function
End Class

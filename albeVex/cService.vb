Imports System
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.IO
Imports System.Collections
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports albeVex.cError
Imports torteBex
Imports albeVex.almdb


'************************************************************************************************
' Name  :	Class		-	cService
' 	Desc	: This class is an internet server and contract validator class.  It also contains
'             link redundancy methods and system level communication methods.
'************************************************************************************************
<ComVisible(False)> _
Public NotInheritable Class cService

''' <summary>
''' This is the base for the RDDIAGNOSE codes. RD_NETWORKDOWN = 19000 + 11000 = 30000.
''' </summary>
Private Const SERVICEBASECODE As Integer = 19000

''' <summary>
''' With value 0, DA_WINTOTAL is what an unassigned DEFAULTAPPLICATION field holds.
''' </summary>
Public Enum DEFAULTAPPLICATION
    DA_WINTOTAL = 0
    DA_MERCURY = 1
    DA_VAULT = 2
    DA_XSITE = 3
End Enum

''' <summary>
''' RD_SUCCESS, RD_SERVICESAVAILABLE and RD_SERVICESCURRENT are all 0 and cannot be told apart
''' by value. Every other code is negative, so "&lt; 0" separates failure from success.
''' </summary>
Public Enum RDREDUN
    RD_SUCCESS = 0
    RD_SERVICESAVAILABLE = 0
    RD_SERVICESNONE = -1
    RD_SERVICESPINGFAILED = -4
    RD_SERVICESCURRENT = 0
    RD_SERVICESFILEMISSING = -10
    RD_SERVICESBACKUP = -11
    RD_SERVICESSTALE = -12
End Enum

''' <summary>
''' Only RD_OK and RD_SERVERUNREACHABLE are small numbers. The rest count up from RD_NETWORKDOWN
''' = 30000: POSSIBLESERVICESDOWN 30001, POSSIBLESERVERSDOWN 30002, DNSUNREACHABLE 30003 and
''' HOSTNOTFOUND 30004.
''' </summary>
Public Enum RDDIAGNOSE
    RD_OK = 0 '0
    RD_NETWORKDOWN = (SERVICEBASECODE + 11000) 'code = RD_OK + ".1"
    RD_SERVERUNREACHABLE = 2
    RD_HOSTNOTFOUND = RD_NETWORKDOWN + 4
    RD_DNSUNREACHABLE = RD_NETWORKDOWN + 3
    RD_POSSIBLESERVICESDOWN = RD_NETWORKDOWN + 1
    RD_POSSIBLESERVERSDOWN = RD_NETWORKDOWN + 2
End Enum

''' <summary>
''' This enum mixes contract types (1 to 7, with 99 for none) with check results (0 valid,
''' negative for errors). A value has to be read knowing which of the two it stands for.
''' </summary>
Public Enum CONTRACTS
    CT_NONE = 99
    CT_PLATINUM = 1
    CT_GOLD = 2
    CT_SILVER = 3
    CT_100DAYS = 4
    CT_TEMP = 5
    CT_UCICU = 6
    CT_DEMO = 7
    CT_CONTRACTEXPIRED = -1
    CT_CONTRACTMISSING = -2
    CT_CONTRACTERROR = -3
    CT_CONTRACTVALID = 0
End Enum

''' <summary>
''' There are three locations for the regular list, three for beta and two for internal. The
''' entries carry host and path but no scheme.
''' </summary>
Private Const KRF_URL_1 = "www.primary-host.example/redundancy/alaredun.ini"
Private Const KRF_URL_2 = "www.secondary-host.example/redundancy/alaredun.ini"
Private Const KRF_URL_3 = "backup.primary-host.example/redundancy/alaredun.ini"
Private Const KRFB_URL_1 = "www.primary-host.example/redundancy/alaredunbeta.ini"
Private Const KRFB_URL_2 = "www.secondary-host.example/redundancy/alaredunbeta.ini"
Private Const KRFB_URL_3 = "backup.primary-host.example/redundancy/alaredunbeta.ini"
Private Const KRFI_URL_1 = "www.primary-host.example/redundancy/alaredunInternal.ini"
Private Const KRFI_URL_2 = "www.secondary-host.example/redundancy/alaredunInternal.ini"

''' <summary>
''' Unlike the redundancy entries above, these are bare host names with no path.
''' </summary>
Private Const KNEWPROJ2000SERVER = "smtp.mail-partner.example"
Private Const KOLDPROJ2000SERVER = "mail.mail-partner.example"

''' <summary>
''' Each name matches the base name of one list file above, e.g. alaredun for alaredun.ini.
''' _REDUNKEEP has no matching location.
''' </summary>
Private Const _REDUN As String = "alaredun"
Private Const _REDUNBETA As String = "alaredunbeta"
Private Const _REDUNINTERNAL As String = "alareduninternal"
Private Const _REDUNKEEP As String = "alaredunkeep"

''' <summary>
''' A list older than this many days is stale and is downloaded anew.
''' </summary>
Private Const RF_STALEDAYS As Integer = 7
' the key of EncryptPW and DecryptPW
Private Const PW_KEY As String = "SRVC"


Private m_inet As cWinInet
Private m_bOffline As Boolean
Private _RedunFullName As String
Private _RedunSectionName As String
''' <summary>
''' These ArrayLists are untyped, so items come back as Object and must be converted to String
''' before use.
''' </summary>
Private _ServiceURLs As ArrayList
Private _ServicesPingable As ArrayList
Private _ServicesBalancing As ArrayList
Private m_lIndex As Integer
Private m_lDiagCode As Integer


Private m_bLoadBalance As Boolean
Private m_bBalancingAttempted As Boolean
Private m_bCurrentBalanced As Boolean
Private m_bConvertHostToIP As Boolean
Private m_bDisablePing As Boolean
Private m_bUseDomain As Boolean
Private m_szPassword As String
Private m_lApplication As DEFAULTAPPLICATION
Private m_szRedunPath As String
Private _IniFullName As String
Private _ProductIniSectionName As String
Private m_szProgDir As String
Private _eLog As cLog
'************************************************************************************************
'     PROPERTIES
'************************************************************************************************



'************************************************************************************************
' description	: sets a beta flag
'       when set, it adds a tag to the resdunfullname
'example: If value = true then pass 'beta' parameter to Redun
'parameter:  value - boolean flag
'returns  :  nothing
'************************************************************************************************
Public Property beta() As Boolean
    Get
        Return FileNamePart(FNP.NAME, _RedunFullName).ToLower = _REDUNBETA
    End Get
    Set(ByVal Value As Boolean)
        _RedunFullName = Path.Combine(m_szRedunPath, If(Value, _REDUNBETA, _REDUN) & ".ini")
    End Set
End Property

'************************************************************************************************
' description	: did we successfully attempt to load balance
'
' return		: true if this cservice class is being used for load balancing
'************************************************************************************************
Public ReadOnly Property LoadBalanced() As Boolean
    Get
        Return m_bLoadBalance
    End Get
End Property

'************************************************************************************************
' description	: get the diagnostic code RDDIAGNOSE
'
' return		: diagnostic code
'************************************************************************************************
Public ReadOnly Property DiagnosticCode() As Integer
    Get
        Return m_lDiagCode
    End Get
End Property

'************************************************************************************************
' description	: initialize a description of this service and setup our box insets
'************************************************************************************************
Public Sub InitializeService()
    m_inet = New cWinInet
    _ServiceURLs = New ArrayList
    m_szProgDir = If(g_szProgDir <> "", g_szProgDir, AppDomain.CurrentDomain.BaseDirectory)
    m_szRedunPath = m_szProgDir
    ' WINTOTAL, MERCURY, VAULT or XSITE
    _RedunSectionName = m_lApplication.ToString.Substring(3)
    beta = g_bBeta
    m_bConvertHostToIP = File.Exists(pelrobexHostsFilePath)
    m_bDisablePing = IniReader.ReadBoolean(cSettings.EldefenINI, "Settings", "VBOffline", False)
    ' the settings' password as stored, EncryptPW's form
    m_szPassword = cSettings.GetcSettings.Password
End Sub

''************************************************************************************************
'' description	: get the section in the INI file used for redunany listing
''
'' return		: section name in the INI file.
''*************************************************************************************************
Public ReadOnly Property IniSection() As String
    Get
        Return _RedunSectionName
    End Get
End Property

'************************************************************************************************
' description	: get/set the current service being used
'
' return		: set current.
' parameter	: index into the service array
'************************************************************************************************
Private Property ServiceIndex() As Integer
    Get
        Return m_lIndex
    End Get
    Set(ByVal Value As Integer)
        ' past either end of the list it wraps round
        m_lIndex = If(_ServiceURLs.Count > 0, ((Value Mod _ServiceURLs.Count) + _ServiceURLs.Count) Mod _ServiceURLs.Count, 0)
    End Set
End Property

'************************************************************************************************
' description	: determine that the current service address is pinable.

'************************************************************************************************
Public ReadOnly Property ServicePingable() As Boolean
    Get
        Return Service <> "" AndAlso PingHost(Service)
    End Get
End Property

'************************************************************************************************
' description	: get the current service url being used
'
' return		: URL.
'************************************************************************************************
Public ReadOnly Property Service() As String
    Get
        Return If(_ServiceURLs.Count > 0, CStr(_ServiceURLs(m_lIndex)), "")
    End Get
End Property

'************************************************************************************************
' description	: get the next service url being used
'
' return		: URL.
'************************************************************************************************
Public ReadOnly Property NextService() As String
    Get
        ServiceIndex = m_lIndex + 1
        Return Service
    End Get
End Property

'************************************************************************************************
' description	: step on to the next service that answers a ping, the current one last
'
' return		: that service's url, or "" where none does
'************************************************************************************************
Public ReadOnly Property NextValidService() As String
    Get
        For i As Integer = 1 To _ServiceURLs.Count
            If PingHost(NextService) Then Return Service
        Next
        Return ""
    End Get
End Property

'************************************************************************************************
' description	: get the service url after the current one, staying on the current one
'
'************************************************************************************************
Public ReadOnly Property NextURL() As String
    Get
        Return If(_ServiceURLs.Count > 0, CStr(_ServiceURLs((m_lIndex + 1) Mod _ServiceURLs.Count)), "")
    End Get
End Property

'************************************************************************************************
' description	: get url that can be used from our load balanced list
'
' return		: load balanced url or msa service
'************************************************************************************************
Public ReadOnly Property LoadBalancedService() As String
    Get
        ' the list's services that answer a ping are balanced, one picked at random each time
        If Not m_bBalancingAttempted Then
            m_bBalancingAttempted = True
            _ServicesBalancing = New ArrayList
            For Each szURL As String In _ServiceURLs
                If PingHost(szURL) Then _ServicesBalancing.Add(szURL)
            Next
            m_bLoadBalance = _ServicesBalancing.Count > 0
        End If
        If m_bLoadBalance Then ServiceIndex = _ServiceURLs.IndexOf(_ServicesBalancing(New Random().Next(_ServicesBalancing.Count)))
        Return Service
    End Get
End Property

'************************************************************************************************
' description	: get/set the redundance file being used directly
'
'************************************************************************************************
Public Property RedundancyFilePath() As String
    Get
        Return _RedunFullName
    End Get
    Set(ByVal Value As String)
        _RedunFullName = Value
    End Set
End Property

'************************************************************************************************
' description	: get/set our local hosts file use for host to IP name resolution
'
' return		: true = try or false = do not
'************************************************************************************************
Public Property HostNameToIP() As Boolean
    Get
        Return m_bConvertHostToIP
    End Get
    Set(ByVal Value As Boolean)
        m_bConvertHostToIP = Value
    End Set
End Property

'************************************************************************************************
' description	: get our local hosts file path: "hosts" in the program folder. Its lines are
'                 "address name ..." as in the system's hosts file, but the address may carry a
'                 port (an IP end point such as 127.0.0.1:8080); # starts a comment.
'
' return		: hosts file path
'************************************************************************************************
Private ReadOnly Property pelrobexHostsFilePath() As String
    Get
        Return Path.Combine(m_szProgDir, "hosts")
    End Get
End Property

'************************************************************************************************
' description	: reset link after a ping failure of the current link.
'
' return		: nothing,
'************************************************************************************************
Public Sub ResetService()
    m_lIndex = 0
    m_bBalancingAttempted = False
End Sub

'************************************************************************************************
' description	: load registry entry with our link redunancy information based on vartye.
'                 if a load balancing list does not exist. it trys to load for:  KRF_URL_1,KRF_URL_2
'
' parameters: the list's name (alaredun, alaredunbeta, alareduninternal); "" keeps the list in use
'
' return		: RD_SUCCESS, or RD_SERVICESNONE where the list names no service
'************************************************************************************************
Public Function LoadRedunURLs(ByVal pRedunName As String) As RDREDUN
    Return LoadRedunURLs(pRedunName, True, 0)
End Function


''' <summary>
''' The type of the second argument selects the overload. A Boolean goes to verify, while an
''' Integer variable or literal such as 1 goes to condition. Only the Integer forms take
''' condition ByRef.
''' </summary>
Public Function LoadRedunURLs(ByVal pRedunName As String, ByVal verify As Boolean) As RDREDUN
    Return LoadRedunURLs(pRedunName, verify, 0)
End Function

Public Function LoadRedunURLs(ByVal pRedunName As String, ByRef condition As Integer) As RDREDUN
    Return LoadRedunURLs(pRedunName, True, condition)
End Function

'************************************************************************************************
' description	: with verify, a missing or stale list is downloaded first, and condition comes
'                 back as VerifyRedunFile's answer; without it the list is read as it is
'
' return		: RD_SUCCESS, RD_SERVICESNONE where the list names no service,
'                 RD_SERVICESFILEMISSING where there is no list
'************************************************************************************************
Public Function LoadRedunURLs(ByVal pRedunName As String, ByVal verify As Boolean, ByRef condition As Integer) As RDREDUN
    If pRedunName <> "" Then _RedunFullName = Path.Combine(m_szRedunPath, pRedunName & ".ini")
    condition = If(verify, VerifyRedunFile(), RDREDUN.RD_SERVICESCURRENT)
    Return ServiceUrls()
End Function


Private Function CreateCService() As cService


End Function

'************************************************************************************************
' description	: load our service from the ini redunancy file.
'              : it will first look at the RF_FILENAME (alaredun.ini)
'                in the current program directory,. if not
'                we will try to download this.
'
' return		: RD_SERVICESCURRENT, RD_SERVICESSTALE where a stale list could not be
'                 downloaded anew, RD_SERVICESFILEMISSING where a missing one could not be
'************************************************************************************************
Private Function VerifyRedunFile() As RDREDUN
    Dim bHad As Boolean = File.Exists(_RedunFullName)
    If UpdateRedundancyFile() Then Return RDREDUN.RD_SERVICESCURRENT
    Return If(bHad, RDREDUN.RD_SERVICESSTALE, RDREDUN.RD_SERVICESFILEMISSING)
End Function

' the list's services, the values of the application's section, in file order
Private Function ServiceUrls() As RDREDUN
    Dim aszEntries() As String = IniReader.ReadAllINIEntries(_RedunFullName, IniSection)
    _ServiceURLs = New ArrayList
    If aszEntries Is Nothing Then Return RDREDUN.RD_SERVICESFILEMISSING
    For Each szEntry As String In aszEntries
        _ServiceURLs.Add(szEntry.Substring(szEntry.IndexOf("="c) + 1).Trim)
    Next
    ResetService()
    Return If(_ServiceURLs.Count > 0, RDREDUN.RD_SUCCESS, RDREDUN.RD_SERVICESNONE)
End Function

'************************************************************************************************
' description	: verify that our servicer url specified is accessible and
'                 using our optionally passed redundancy file, attempt to ping to next valid service
'                 available.
'                 if a load balancing list is detected (validateredundancy() used)
'                 then we try to ping the next redundancy item.
'
' parameters: pszServiceURL - new server URL
'             pbPing - flag whether to ping and redun our web address
'
' requires (prior to calling):
'             m_bRegService must be True to access RegKeys Registry
'************************************************************************************************
Public Function ServiceAccessible(Optional ByVal pszServiceURL As String = "", Optional ByRef pbPing As Boolean = True, Optional ByRef pnReason As RDREDUN = RDREDUN.RD_SUCCESS) As Boolean
    pnReason = RDREDUN.RD_SUCCESS
    If pszServiceURL <> "" Then
        ' a new server URL goes to the head of the list and becomes the current one
        If Not _ServiceURLs.Contains(pszServiceURL) Then _ServiceURLs.Insert(0, pszServiceURL)
        ServiceIndex = _ServiceURLs.IndexOf(pszServiceURL)
    End If
    If _ServiceURLs.Count = 0 Then
        pnReason = RDREDUN.RD_SERVICESNONE
        Return False
    End If
    If Not pbPing OrElse ServicePingable OrElse NextValidService <> "" Then Return True
    pnReason = RDREDUN.RD_SERVICESPINGFAILED
    Return False
End Function

'************************************************************************************************
' description	: validate our contained redundancy information
'
' parameters	: szFileName - user may optionally choose an alternate redunancy file
' return		: RD_SUCCESS where the application's section names a service, RD_SERVICESNONE
'                 where it names none, RD_SERVICESFILEMISSING where there is no such file
'************************************************************************************************
Public Function ValidateRedundancyFile(Optional ByRef szFileName As String = "") As RDREDUN
    If szFileName = "" Then szFileName = _RedunFullName
    Dim aszEntries() As String = IniReader.ReadAllINIEntries(szFileName, IniSection)
    If aszEntries Is Nothing Then Return RDREDUN.RD_SERVICESFILEMISSING
    Return If(aszEntries.Length > 0, RDREDUN.RD_SUCCESS, RDREDUN.RD_SERVICESNONE)
End Function
'************************************************************************************************
' description	: constructor.
'************************************************************************************************
Public Sub New(ByVal lApplication As DEFAULTAPPLICATION)
    m_lApplication = lApplication
    InitializeService()
End Sub

''' <summary>
''' Without the DEFAULTAPPLICATION argument, m_lApplication keeps 0, which is DA_WINTOTAL.
''' </summary>
Public Sub New()
    InitializeService()
End Sub


'************************************************************************************************
' description	: get our redundancy list, and pass back in ServiceURLs
'
' return		: RD_SUCCESS, or RD_SERVICESNONE where there is none
'************************************************************************************************
Public Function GetBackupURLs(ByRef ServiceURLs As ArrayList) As RDREDUN
    If _ServiceURLs.Count = 0 Then LoadRedunURLs("")
    ServiceURLs = New ArrayList(_ServiceURLs)
    Return If(ServiceURLs.Count > 0, RDREDUN.RD_SUCCESS, RDREDUN.RD_SERVICESNONE)
End Function


'************************************************************************************************
'Name		:match_proj2000_mail
' returns	: 1 where address (an e-mail address or a server's) is on the new proj2000 mail
'             server, 2 where it is on the old one, else 0; where it matches, suggest comes back
'             as the new server's name
Public Function match_proj2000_mail(ByVal address As String, Optional ByRef suggest As String = "") As Integer
    Dim szHost As String = ""
    SplitURL(address.Substring(address.IndexOf("@"c) + 1), szHost)
    Select Case szHost.ToLower
        Case KNEWPROJ2000SERVER
            match_proj2000_mail = 1
        Case KOLDPROJ2000SERVER
            match_proj2000_mail = 2
        Case Else
            Return 0
    End Select
    suggest = KNEWPROJ2000SERVER
End Function

'************************************************************************************************
' description	: determine we are online
'
' parameters	:  TryPing - optionally skip pinging
' notes			: VBOffline=1, if true we will not try to ping.
' return		: boolean
'************************************************************************************************
Public Function IsOnline(ByVal bTryPing As Boolean)
    m_bOffline = Not m_inet.IsOnline(bTryPing AndAlso Not m_bDisablePing)
    Return Not m_bOffline
End Function


'************************************************************************************************
' description	: determine why a certain hostname is not connecting
'                 Returns a list of condition codes that correspond to possible reasons of
'                 link failure.
' no	service url = null or not valid host: apply defaults choose first and try.
' not  pingable
'  0		.0			= ER_SUCCESS: "SERVICES SUCCESS
'  1		.1			= ER_NETWORKDOWN :  "Networking is down."
'  2		.1.1		= ER_SERVER UNREACHABLE: "Server is not available."
'  3		.1.2		= ER_SERVERERROR": "Server error"
'  4		.1.1.1		= ER_DNSUNREACHABLE":"DNS server is unreachable."
'  5		.1.1.2		= ER_HOSTNOTFOUND": "Host not found."
'  6		.1.1.3		= ER_REDUNERROR | ER_REDUNMISSING | ER_REDUNBACKUP | ER_FALSEVALIDATED : " Corrupted Contract."
'  7	        = ER_LOADBALANCINGFAIL | ER_LOADBALNCINGREPLACE:" All services are currently down."
'  8	        = ER_LOADBALANCINGSUCCESS: "Redundancy services are up, but
' parameters	: none
' return RD_OK, or the RDDIAGNOSE code of the reason the current service does not answer
'************************************************************************************************
Public Function diagnose() As RDDIAGNOSE
    Dim szHost As String = "", szIP As String = "", szBuffer As String = ""
    If _ServiceURLs.Count = 0 Then LoadRedunURLs("")
    SplitURL(IPURL(Service), szHost)
    If Not IsOnline(False) Then
        m_lDiagCode = RDDIAGNOSE.RD_NETWORKDOWN
    ElseIf szHost = "" OrElse m_inet.GetHostByName(szHost, szIP) <> cWinInet.WSA.WSANOERROR Then
        m_lDiagCode = If(m_inet.IsDNSDown, RDDIAGNOSE.RD_DNSUNREACHABLE, RDDIAGNOSE.RD_HOSTNOTFOUND)
    ElseIf Not ServicePingable Then
        ' where no server of the list answers a ping, all may be down
        m_lDiagCode = RDDIAGNOSE.RD_POSSIBLESERVERSDOWN
        For Each szURL As String In _ServiceURLs
            If PingHost(szURL) Then
                m_lDiagCode = RDDIAGNOSE.RD_SERVERUNREACHABLE
                Exit For
            End If
        Next
    ElseIf m_inet.getURLAsBuffer(IPURL(Service), szBuffer) >= 500 Then
        ' the server answers a ping, but its service no request (a WinInet error code is 12000 up)
        m_lDiagCode = RDDIAGNOSE.RD_POSSIBLESERVICESDOWN
    Else
        m_lDiagCode = RDDIAGNOSE.RD_OK
    End If
    Return m_lDiagCode
End Function

''' <summary>
''' host and ip are passed as separate strings, so the ip argument is never parsed or checked
''' for format here.
''' </summary>
Public Sub SaveIPEndPoint(ByVal host As String, ByVal ip As String)
    Dim lines As New List(Of String)
    Dim aszEntry As List(Of String)
    Dim nEntries As Integer
    If File.Exists(pelrobexHostsFilePath) Then lines.AddRange(File.ReadAllLines(pelrobexHostsFilePath))
    ' host leaves its earlier line, the line's other names stay; a line left without names goes
    For i As Integer = lines.Count - 1 To 0 Step -1
        aszEntry = New List(Of String)(HostsEntry(lines(i)))
        nEntries = aszEntry.Count
        For j As Integer = nEntries - 1 To 1 Step -1
            If String.Compare(aszEntry(j), host, True) = 0 Then aszEntry.RemoveAt(j)
        Next
        If aszEntry.Count = 1 AndAlso nEntries > 1 Then
            lines.RemoveAt(i)
        ElseIf aszEntry.Count < nEntries Then
            lines(i) = String.Join(vbTab, aszEntry)
        End If
    Next
    lines.Add(ip & vbTab & host)
    File.WriteAllLines(pelrobexHostsFilePath, lines)
End Sub

'************************************************************************************************
' description	: look szHostName up in our local hosts file
'
' return		: its address, or "" where the file names it nowhere
'************************************************************************************************
Public Function lookupIPHostFile(ByVal szHostName As String) As String
    If Not File.Exists(pelrobexHostsFilePath) Then Return ""
    For Each szLine As String In File.ReadAllLines(pelrobexHostsFilePath)
        Dim aszEntry() As String = HostsEntry(szLine)
        For i As Integer = 1 To aszEntry.Length - 1
            If String.Compare(aszEntry(i), szHostName, True) = 0 Then Return aszEntry(0)
        Next
    Next
    Return ""
End Function

' a hosts file line's address and names, its comment left out
Private Shared Function HostsEntry(ByVal szLine As String) As String()
    Return szLine.Split("#"c)(0).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
End Function

''' <summary>
''' pbUseCache is Optional ByRef. Changes made to it reach the caller only when a variable is
''' passed, not a literal or an omitted argument.
''' </summary>
Public Function ResolveHostNameToIP(ByVal pszHost As String, Optional ByRef pbUseCache As Boolean = True) As String
    ' while HostNameToIP is off, names are left to the system
    If Not m_bConvertHostToIP OrElse IsIp(pszHost) Then Return pszHost
    Dim szIP As String = If(pbUseCache, lookupIPHostFile(pszHost), "")
    ' pbUseCache comes back True where the hosts file answered; a name resolved otherwise is saved there
    pbUseCache = szIP <> ""
    If szIP = "" AndAlso m_inet.GetHostByName(pszHost, szIP) = cWinInet.WSA.WSANOERROR Then SaveIPEndPoint(pszHost, szIP)
    Return szIP
End Function

' szURL with its host resolved by ResolveHostNameToIP
Private Function IPURL(ByVal szURL As String) As String
    Dim szHost As String = ""
    SplitURL(szURL, szHost)
    If szHost = "" Then Return szURL
    Dim szIP As String = ResolveHostNameToIP(szHost)
    If szIP = "" Then Return szURL
    Return szURL.Substring(0, szURL.IndexOf(szHost)) & szIP & szURL.Substring(szURL.IndexOf(szHost) + szHost.Length)
End Function

' true where szURL's server answers a ping, or pinging is disabled (VBOffline)
Private Function PingHost(ByVal szURL As String) As Boolean
    Dim szHost As String = ""
    SplitURL(IPURL(szURL), szHost)
    Return m_bDisablePing OrElse m_inet.Ping(szHost)
End Function

'************************************************************************************************
' description	:  our download http get, check date of existing redundancy file before opening a new one
'
'
' assumptions	:  http download in this process. this process does not have access to current
'                 cpp program path to our owned code or passed files.
'************************************************************************************************
Public Function UpdateRedundancyFile() As Boolean
    Dim szNew As String = _RedunFullName & ".new"
    Dim aszURLs() As String
    If File.Exists(_RedunFullName) AndAlso File.GetLastWriteTime(_RedunFullName) > Now.AddDays(-RF_STALEDAYS) Then Return True
    Select Case FileNamePart(FNP.NAME, _RedunFullName).ToLower
        Case _REDUNBETA
            aszURLs = {KRFB_URL_1, KRFB_URL_2, KRFB_URL_3}
        Case _REDUNINTERNAL
            aszURLs = {KRFI_URL_1, KRFI_URL_2}
        Case Else
            aszURLs = {KRF_URL_1, KRF_URL_2, KRF_URL_3}
    End Select
    ' each location in turn, until one serves a list that names this application's services
    For Each szURL As String In aszURLs
        If m_inet.GetURLAsFile(IPURL(szURL), szNew) = 200 AndAlso ValidateRedundancyFile(szNew) = RDREDUN.RD_SUCCESS Then
            File.Copy(szNew, _RedunFullName, True)
            File.Delete(szNew)
            Return True
        End If
    Next
    File.Delete(szNew)
    Return False
End Function


''' <summary>
''' The out values are Optional ByRef, so they reach the caller only through variables. The
''' default expiration #12:00:00 AM# equals Date.MinValue. The default contract type is
''' CT_CONTRACTVALID (0), which is a check result, not a contract type.
''' </summary>
Public Function VerifyContract(ByVal pszCustomerNumber As String, Optional ByRef peContractType As CONTRACTS = CONTRACTS.CT_CONTRACTVALID, Optional ByRef pdtExpirationDate As Date = #12:00:00 AM#, Optional ByRef is_beta As Boolean = False, Optional ByRef pbPromptIfExpiring As Boolean = False) As CONTRACTS
    Dim szReply As String = ""
    Dim aszTokens() As String = Nothing
    Dim nResult As Integer
    g_bContractVerified = False
    If _ServiceURLs.Count = 0 Then LoadRedunURLs("")
    ' the list's contract service answers the token list "result,contract type,expiration date,beta"
    If Service = "" OrElse m_inet.PostUrlAsBuffer(IPURL(Service), "customer=" & UrlEncode(pszCustomerNumber) & "&password=" & UrlEncode(DecryptPW(m_szPassword)), szReply) <> 200 _
        OrElse CTokens.FillArrayWithTokens(aszTokens, szReply.Trim) = 0 OrElse Not Integer.TryParse(aszTokens(1), nResult) Then Return CONTRACTS.CT_CONTRACTERROR
    ' a refusal gives its reason: expired, missing or error
    If nResult <> CONTRACTS.CT_CONTRACTVALID Then Return If(nResult < 0 AndAlso nResult >= CONTRACTS.CT_CONTRACTERROR, nResult, CONTRACTS.CT_CONTRACTERROR)
    If aszTokens.Length < 5 OrElse Not Date.TryParse(aszTokens(3), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, pdtExpirationDate) Then Return CONTRACTS.CT_CONTRACTERROR
    If pdtExpirationDate < Today Then Return CONTRACTS.CT_CONTRACTEXPIRED
    peContractType = CInt(Val(aszTokens(2)))
    is_beta = aszTokens(4) = "1"
    g_bContractVerified = True
    Return CONTRACTS.CT_CONTRACTVALID
End Function

' a stored password: EnCryptAscii's pairs, URL-encoded, since they hold control and non-ASCII characters
Private Function DecryptPW(ByRef pw As String) As String
    Return DecryptAscii(UrlDecode(pw), PW_KEY)
End Function

Private Function EncryptPW(ByRef pw As String) As String
    Return UrlEncode(EnCryptAscii(pw, PW_KEY))
End Function

End Class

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
''' = 30000: POSSIBLESERVICESDOWN 30001, DNSUNREACHABLE and POSSIBLESERVERSDOWN both 30003, and
''' HOSTNOTFOUND 30004. A Select Case on 30003 cannot tell DNSUNREACHABLE from
''' POSSIBLESERVERSDOWN.
''' </summary>
Public Enum RDDIAGNOSE
    RD_OK = 0 '0
    RD_NETWORKDOWN = (SERVICEBASECODE + 11000) 'code = RD_OK + ".1"
    RD_SERVERUNREACHABLE = 2
    RD_HOSTNOTFOUND = RD_NETWORKDOWN + 4
    RD_DNSUNREACHABLE = RD_NETWORKDOWN + 3
    RD_POSSIBLESERVICESDOWN = RD_NETWORKDOWN + 1
    RD_POSSIBLESERVERSDOWN = RD_NETWORKDOWN + 3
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

    End Get
    Set(ByVal Value As Boolean)

    End Set
End Property

'************************************************************************************************
' description	: did we successfully attempt to load balance
'
' return		: true if this cservice class is being used for load balancing
'************************************************************************************************
Public ReadOnly Property LoadBalanced() As Boolean
    Get

    End Get
End Property

'************************************************************************************************
' description	: get the diagnostic code RDDIAGNOSE
'
' return		: diagnostic code
'************************************************************************************************
Public ReadOnly Property DiagnosticCode() As Integer
    Get

    End Get
End Property

'************************************************************************************************
' description	: initialize a description of this service and setup our box insets
'************************************************************************************************
Public Sub InitializeService()

End Sub

''************************************************************************************************
'' description	: get the section in the INI file used for redunany listing
''
'' return		: section name in the INI file.
''*************************************************************************************************
Public ReadOnly Property IniSection() As String
    Get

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

    End Get
    Set(ByVal Value As Integer)

    End Set
End Property

'************************************************************************************************
' description	: determine that the current service address is pinable.

'************************************************************************************************
Public ReadOnly Property ServicePingable() As Boolean
    Get

    End Get
End Property

'************************************************************************************************
' description	: get the current service url being used
'
' return		: URL.
'************************************************************************************************
Public ReadOnly Property Service() As String
    Get

    End Get
End Property

'************************************************************************************************
' description	: get the next service url being used
'
' return		: URL.
'************************************************************************************************
Public ReadOnly Property NextService() As String
    Get

    End Get
End Property

Public ReadOnly Property NextValidService() As String
    Get

    End Get
End Property

'************************************************************************************************
' description	: get the current service url being used
'
'************************************************************************************************
Public ReadOnly Property NextURL() As String
    Get

    End Get
End Property

'************************************************************************************************
' description	: get url that can be used from our load balanced list
'
' return		: load balanced url or msa service
'************************************************************************************************
Public ReadOnly Property LoadBalancedService() As String
    Get

    End Get
End Property

'************************************************************************************************
' description	: get/set the redundance file being used directly
'
'************************************************************************************************
Public Property RedundancyFilePath() As String
    Get

    End Get
    Set(ByVal Value As String)

    End Set
End Property

'************************************************************************************************
' description	: get/set our local hosts file use for host to IP name resolution
'
' return		: true = try or false = do not
'************************************************************************************************
Public Property HostNameToIP() As Boolean
    Get

    End Get
    Set(ByVal Value As Boolean)

    End Set
End Property

'************************************************************************************************
' description	: get/set our local hosts file path
'
' return		: hosts file path
'************************************************************************************************
Private ReadOnly Property pelrobexHostsFilePath() As String
    Get

    End Get
End Property

'************************************************************************************************
' description	: reset link after a ping failure of the current link.
'
' return		: nothing,
'************************************************************************************************
Public Sub ResetService()

End Sub

'************************************************************************************************
' description	: load registry entry with our link redunancy information based on vartye.
'                 if a load balancing list does not exist. it trys to load for:  KRF_URL_1,KRF_URL_2
'
' parameters: reg section name
'
' return		: success, RD_NOLOADBALANCING etc.
'************************************************************************************************
Public Function LoadRedunURLs(ByVal pRedunName As String) As RDREDUN

End Function


''' <summary>
''' The type of the second argument selects the overload. A Boolean goes to verify, while an
''' Integer variable or literal such as 1 goes to condition. Only the Integer forms take
''' condition ByRef.
''' </summary>
Public Function LoadRedunURLs(ByVal pRedunName As String, ByVal verify As Boolean) As RDREDUN

End Function

Public Function LoadRedunURLs(ByVal pRedunName As String, ByRef condition As Integer) As RDREDUN

End Function

Public Function LoadRedunURLs(ByVal pRedunName As String, ByVal verify As Boolean, ByRef condition As Integer) As RDREDUN

End Function


Private Function CreateCService() As cService


End Function

'************************************************************************************************
' description	: load our service from the ini redunancy file.
'              : it will first look at the RF_FILENAME (alaredun.ini)
'                in the current program directory,. if not
'                we will try to download this.
'
' return		: success, RD_NOLOADBALANCING etc.
'************************************************************************************************
Private Function VerifyRedunFile() As RDREDUN

End Function

Private Function ServiceUrls() As RDREDUN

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


End Function

'************************************************************************************************
' description	: validate our contained redundancy information
'
' parameters	: szFileName - user may optionally choose an alternate redunancy file
' return		: success or error code RD_SERVICESBLANK etc.
'************************************************************************************************
Public Function ValidateRedundancyFile(Optional ByRef szFileName As String = "") As RDREDUN

End Function
'************************************************************************************************
' description	: constructor.
'************************************************************************************************
Public Sub New(ByVal lApplication As DEFAULTAPPLICATION)

End Sub

''' <summary>
''' Without the DEFAULTAPPLICATION argument, m_lApplication keeps 0, which is DA_WINTOTAL.
''' </summary>
Public Sub New()

End Sub


'************************************************************************************************
' description	: get our redundancy list, and pass back in ServiceURLs
'
' return		: success, RD_NOLOADBALANCING etc.
'************************************************************************************************
Public Function GetBackupURLs(ByRef ServiceURLs As ArrayList) As RDREDUN

End Function


'************************************************************************************************
'Name		:match_proj2000_mail
Public Function match_proj2000_mail(ByVal address As String, Optional ByRef suggest As String = "") As Integer


End Function

'************************************************************************************************
' description	: determine we are online
'
' parameters	:  TryPing - optionally skip pinging
' notes			: VBOffline=1, if true we will not try to ping.
' return		: boolean
'************************************************************************************************
Public Function IsOnline(ByVal bTryPing As Boolean)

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
' return success or failure
'************************************************************************************************
Public Function diagnose() As RDDIAGNOSE


End Function

''' <summary>
''' host and ip are passed as separate strings, so the ip argument is never parsed or checked
''' for format here.
''' </summary>
Public Sub SaveIPEndPoint(ByVal host As String, ByVal ip As String)

End Sub

Public Function lookupIPHostFile(ByVal szHostName As String) As String

End Function

''' <summary>
''' pbUseCache is Optional ByRef. Changes made to it reach the caller only when a variable is
''' passed, not a literal or an omitted argument.
''' </summary>
Public Function ResolveHostNameToIP(ByVal pszHost As String, Optional ByRef pbUseCache As Boolean = True) As String

End Function

'************************************************************************************************
' description	:  our download http get, check date of existing redundancy file before opening a new one
'
'
' assumptions	:  http download in this process. this process does not have access to current
'                 cpp program path to our owned code or passed files.
'************************************************************************************************
Public Function UpdateRedundancyFile() As Boolean

End Function


''' <summary>
''' The out values are Optional ByRef, so they reach the caller only through variables. The
''' default expiration #12:00:00 AM# equals Date.MinValue. The default contract type is
''' CT_CONTRACTVALID (0), which is a check result, not a contract type.
''' </summary>
Public Function VerifyContract(ByVal pszCustomerNumber As String, Optional ByRef peContractType As CONTRACTS = CONTRACTS.CT_CONTRACTVALID, Optional ByRef pdtExpirationDate As Date = #12:00:00 AM#, Optional ByRef is_beta As Boolean = False, Optional ByRef pbPromptIfExpiring As Boolean = False) As CONTRACTS
End Function

Private Function DecryptPW(ByRef pw As String) As String

End Function

Private Function EncryptPW(ByRef pw As String) As String

End Function

End Class

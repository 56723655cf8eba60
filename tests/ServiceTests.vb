Imports System.IO
Imports albeVex
Imports albeVex.cService

''' <summary>
''' cService against the KRF stand-in (stubs/KrfServer) on 127.0.0.1, which each new program
''' folder's hosts file points the KRF host names at.
''' </summary>
Public Class ServiceTests

    ''' <summary>
    ''' The folder's name is unique for this run and stays shared by every test in the class. Served
    ''' paths resolve under its "redundancy" subfolder, so a file one test serves is still there in
    ''' later tests unless that test deletes it.
    ''' </summary>
    Private Shared ReadOnly m_szServed As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"), "redundancy")).Parent.FullName
    ''' <summary>
    ''' One server for the whole class, built over the served folder. Its Host is the address
    ''' written into each program folder's hosts file.
    ''' </summary>
    Private Shared ReadOnly m_oServer As New KrfServer(m_szServed)

    Private Shared Function NewService() As cService
        ' g_szProgDir is a global, and each call replaces it with a fresh, empty temp folder. A
        ' list or hosts file from an earlier service is therefore not found under it.
        g_szProgDir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))).FullName
        File.WriteAllLines(Path.Combine(g_szProgDir, "hosts"), {"# KRF", m_oServer.Host & " www.primary-host.example www.secondary-host.example backup.primary-host.example"})
        ' The service is built only after g_szProgDir and its hosts file exist.
        Return New cService
    End Function

    ' a list of the services for WinTOTAL, served (under redundancy/) or in the program folder
    Private Shared Function WriteList(ByVal szFile As String, ParamArray aszServices() As String) As String
        ' Select's index starts at 0. For example, two services give "Service0=…" and "Service1=…"
        ' under the [WinTOTAL] section.
        File.WriteAllLines(szFile, {"[WinTOTAL]"}.Concat(aszServices.Select(Function(s, i) "Service" & i & "=" & s)))
        Return szFile
    End Function

    ''' <summary>
    ''' For example, Served("alaredun.ini") gives &lt;temp&gt;\&lt;guid&gt;\redundancy\alaredun.ini.
    ''' </summary>
    Private Shared Function Served(ByVal szName As String) As String
        Return Path.Combine(m_szServed, "redundancy", szName)
    End Function

    <Fact>
    Public Sub ListFromStandInStepsAndContractIsRefused()
        WriteList(Served("alaredun.ini"), "www.primary-host.example/svc/a", "www.secondary-host.example/svc/b")
        Dim oService As cService = NewService()
        Dim nCondition As Integer = -99, szSuggest As String = ""
        ' Loading by name is expected to fetch the served list and copy it unchanged into the
        ' program folder. The next two asserts check the condition and the copy.
        Assert.Equal(RDREDUN.RD_SUCCESS, oService.LoadRedunURLs("alaredun", nCondition))
        Assert.Equal(RDREDUN.RD_SERVICESCURRENT, CType(nCondition, RDREDUN))
        Assert.Equal(File.ReadAllText(Served("alaredun.ini")), File.ReadAllText(Path.Combine(g_szProgDir, "alaredun.ini")))
        ' Service gives the first entry, and NextService moves on to the second.
        Assert.Equal("www.primary-host.example/svc/a", oService.Service)
        Assert.Equal("www.secondary-host.example/svc/b", oService.NextService)
        Assert.True(oService.ServiceAccessible())
        ' This contract ID is expected to be reported missing, and the global g_bContractVerified
        ' stays False.
        Assert.Equal(CONTRACTS.CT_CONTRACTMISSING, oService.VerifyContract("C-1042"))
        Assert.False(g_bContractVerified)
        ' as it is with a password stored in the settings in EncryptPW's form
        Environment.SetEnvironmentVariable("windir", g_szProgDir)
        ' The stored value is percent-encoded by Uri.EscapeDataString, so characters such as the
        ' space do not reach the INI raw.
        IniReader.Write(cSettings.EldefenINI, "Settings", "Password", Uri.EscapeDataString(EnCryptAscii("pass word~", "SRVC")))
        ' Dropping the cached settings makes the next service read the INI just written. The
        ' second call below drops them again so later code does not keep this folder's settings.
        cSettings.GetcSettings.DisposecSettings()
        ' A fresh service is built here. It also replaces g_szProgDir, while oService stays in use
        ' below.
        Assert.Equal(CONTRACTS.CT_CONTRACTMISSING, NewService().VerifyContract("C-1042"))
        cSettings.GetcSettings.DisposecSettings()
        ' Expected: the first label of the mixed-case domain "Mail.Mail-Partner.example" is
        ' replaced by "smtp", and the rest comes back in lower case.
        Assert.Equal(2, oService.match_proj2000_mail("bob@Mail.Mail-Partner.example", szSuggest))
        Assert.Equal("smtp.mail-partner.example", szSuggest)
    End Sub

    <Fact>
    Public Sub MissingAndStaleList()
        Dim oService As cService = NewService()
        Dim szList As String = Path.Combine(g_szProgDir, "alaredun.ini"), nCondition As Integer
        ' a list that is served for no location stays missing
        Assert.Equal(RDREDUN.RD_SERVICESFILEMISSING, oService.LoadRedunURLs("alaredunbeta", True, nCondition))
        Assert.Equal(RDREDUN.RD_SERVICESFILEMISSING, CType(nCondition, RDREDUN))
        Assert.Equal("", oService.Service)
        ' a recent list is kept, a stale one downloaded anew, or kept where none is served
        WriteList(Served("alaredun.ini"), "www.primary-host.example/new")
        ' The local list is written just now, so it counts as recent and the served "new" list is
        ' ignored on the next load.
        WriteList(szList, "www.primary-host.example/old")
        oService.LoadRedunURLs("alaredun")
        Assert.Equal("www.primary-host.example/old", oService.Service)
        ' Eight days old counts as stale, so the next load takes the served list instead.
        File.SetLastWriteTime(szList, Now.AddDays(-8))
        oService.LoadRedunURLs("alaredun", nCondition)
        Assert.Equal("www.primary-host.example/new", oService.Service)
        ' The list is made stale again, and nothing is served this time. The load still succeeds
        ' on the old copy, but the condition reports it stale.
        File.SetLastWriteTime(szList, Now.AddDays(-8))
        File.Delete(Served("alaredun.ini"))
        Assert.Equal(RDREDUN.RD_SUCCESS, oService.LoadRedunURLs("alaredun", nCondition))
        Assert.Equal(RDREDUN.RD_SERVICESSTALE, CType(nCondition, RDREDUN))
        ' a served list without this application's services is not taken
        File.WriteAllText(Served("alaredun.ini"), "[Vault]" & vbLf & "Service1=x")
        oService.LoadRedunURLs("alaredun", nCondition)
        Assert.Equal(RDREDUN.RD_SERVICESSTALE, CType(nCondition, RDREDUN))
    End Sub

    <Fact>
    Public Sub NextServiceWraps()
        Dim oService As cService = NewService()
        ' With RedundancyFilePath set, loading with an empty name reads this local list directly.
        oService.RedundancyFilePath = WriteList(Path.Combine(g_szProgDir, "list.ini"), "a/1", "b/2", "c/3")
        Assert.Equal(RDREDUN.RD_SUCCESS, oService.LoadRedunURLs("", False))
        ' From a/1, three steps give b/2 and c/3, then wrap back to a/1.
        Assert.Equal({"b/2", "c/3", "a/1"}, {oService.NextService, oService.NextService, oService.NextService})
        ' NextURL gives the entry after the current one without moving it, so Service still reads
        ' a/1.
        Assert.Equal("b/2", oService.NextURL)
        Assert.Equal("a/1", oService.Service)
    End Sub

    <Fact>
    Public Sub HostsFileHitAndMiss()
        Dim oService As cService = NewService()
        ' bCache starts True. A hosts-file hit leaves it True, while a name resolved elsewhere
        ' sets it False.
        Dim bCache As Boolean = True
        Assert.Equal(m_oServer.Host, oService.ResolveHostNameToIP("WWW.primary-host.example", bCache))
        Assert.True(bCache)
        Assert.Equal("", oService.lookupIPHostFile("localhost"))
        Assert.Equal("127.0.0.1", oService.ResolveHostNameToIP("localhost", bCache))
        Assert.False(bCache)
        Assert.Equal("127.0.0.1", oService.lookupIPHostFile("localhost"))
        ' a saved name leaves its old line, the line's other names stay
        File.AppendAllLines(Path.Combine(g_szProgDir, "hosts"), {"127.0.0.1 alpha merc gamma"})
        oService.SaveIPEndPoint("merc", "10.0.0.5")
        ' The names are read in line order: alpha, merc, gamma.
        Assert.Equal({"127.0.0.1", "10.0.0.5", "127.0.0.1"}, {oService.lookupIPHostFile("alpha"), oService.lookupIPHostFile("merc"), oService.lookupIPHostFile("gamma")})
        ' With HostNameToIP off, the name comes back unchanged instead of as the server's address.
        oService.HostNameToIP = False
        Assert.Equal("www.primary-host.example", oService.ResolveHostNameToIP("www.primary-host.example"))
    End Sub

    <Fact>
    Public Sub DiagnoseServerDown()
        ' The system picks a free port, which is released at once. No one is listening there when
        ' the service tries it.
        Dim oPort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oPort.Start()
        oPort.Stop()
        Dim oService As cService = NewService()
        oService.RedundancyFilePath = WriteList(Path.Combine(g_szProgDir, "list.ini"), oPort.LocalEndpoint.ToString & "/svc", "www.primary-host.example/svc")
        oService.LoadRedunURLs("", False)
        ' diagnose returns the code, and DiagnosticCode is expected to hold the same value as an
        ' Integer.
        Assert.Equal(RDDIAGNOSE.RD_POSSIBLESERVICESDOWN, oService.diagnose)
        Assert.Equal(RDDIAGNOSE.RD_POSSIBLESERVICESDOWN, CType(oService.DiagnosticCode, RDDIAGNOSE))
        ' Against the unreachable first service, verification is expected to give CT_CONTRACTERROR
        ' rather than CT_CONTRACTMISSING.
        Assert.Equal(CONTRACTS.CT_CONTRACTERROR, oService.VerifyContract("C-1042"))
        ' Once the current service is the reachable one, diagnose reports RD_OK.
        Assert.Equal("www.primary-host.example/svc", oService.NextService)
        Assert.Equal(RDDIAGNOSE.RD_OK, oService.diagnose)
    End Sub

End Class

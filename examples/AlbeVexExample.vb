Imports albeVex

''' <summary>
''' Writes an INI value and reads it back (IniReader and ini4), splits and joins a token list
''' (CTokens) and formats a URL (pelrobexDotNetLib). cLog writes an error and a status record to a
''' temp log folder, prints them read back and mails them to an SMTP server on loopback. Given
''' a URL and a file, it gets the URL with
''' cWinInet.GetURLAsFile, saves it to the file and prints the HTTP status (or WinInet error code)
''' and the file's size. Writes a registry value and reads it back (cRegistry), and reads a setting
''' written to ELDEFEN.INI in a temporary Windows folder (cSettings). Starts the KRF stand-in
''' (stubs/KrfServer) on 127.0.0.1, which the program folder's hosts file points the KRF host names
''' at, loads the redundancy list it serves (cService), steps through its services, diagnoses the
''' current one and asks for the contract, which the stand-in refuses; once the stand-in is stopped,
''' diagnoses its service as down.
''' </summary>
Module AlbeVexExample

    Sub Run(ByVal args() As String)
        Dim szIni As String = IO.Path.Combine(IO.Path.GetTempPath, "albevex_example.ini")
        Dim aszTokens() As String = Nothing

        IniReader.Write(szIni, "Tools", "Dir", "C:\Tools\")
        IniReader.Write(szIni, "Tools", "Interval", "15")
        Console.WriteLine("ini {0}: [Tools] Dir={1} Interval={2}", szIni, _
            New ini4(szIni).GetString("tools", "dir", ""), IniReader.ReadInteger(szIni, "Tools", "Interval", 0))

        Dim nTokens As Integer = CTokens.FillArrayWithTokens(aszTokens, "alpha,""beta,gamma"",delta")
        Console.WriteLine("tokens: {0}, the 2nd {1}, joined again {2}", nTokens, aszTokens(2), CTokens.GetArrayAsTokens(aszTokens, nTokens))

        Console.WriteLine("url: {0}, domain {1}", FormatURL("www.Example.com/Dir/Page.htm", FA.URL), FormatURL("www.Example.com/Dir/Page.htm", FA.DOMAIN))

        Dim oReg As New cRegistry
        oReg(cRegistry.EHive.HKEY_CURRENT_USER, "Software\AlbeVexExample", "Interval", cRegistry.EReg.REG_DWORD, 0) = 15
        Console.WriteLine("registry HKCU\Software\AlbeVexExample Interval={0}", oReg(cRegistry.EHive.HKEY_CURRENT_USER, "Software\AlbeVexExample", "Interval", cRegistry.EReg.REG_DWORD, 0))
        oReg.DeleteKey()

        Environment.SetEnvironmentVariable("windir", IO.Path.GetTempPath)
        IniReader.Write(cSettings.EldefenINI, "Settings", "ClientID", "C-1042")
        Console.WriteLine("setting {0}: [Settings] ClientID={1}", cSettings.EldefenINI, cSettings.GetcSettings.ClientID)

        ' cLog: an error and a status record in a temp log folder, read back, then mailed to a
        ' netDumbster SMTP server on 127.0.0.1
        Using oSmtp As netDumbster.smtp.SimpleSmtpServer = netDumbster.smtp.Configuration.Configure().WithAddress(Net.IPAddress.Loopback).WithRandomPort().Build()
            Dim szLogDir As String = IO.Path.Combine(IO.Path.GetTempPath, "albevex_logs")
            IniReader.Write(szIni, "Logging", "LogDir", szLogDir)
            IniReader.Write(szIni, "Logging", "SMTPServer", "127.0.0.1")
            IniReader.Write(szIni, "Logging", "SMTPPort", CStr(oSmtp.Configuration.Port))
            IniReader.Write(szIni, "Logging", "MailTo", "support@example.com")
            If IO.Directory.Exists(szLogDir) Then IO.Directory.Delete(szLogDir, True)
            Dim oLog As New cLog
            oLog.Init(cLog.PRODUCT.OTHER, szIni, "Logging")
            oLog.elog(7, cLog.E_STATUS_TYPE.ST_VB, 53, cLog.E_STATUS_CONTEXT.SC_GENERAL, 4, "File not found")
            oLog.slog(8, cLog.E_STATUS_TYPE.ST_USER, 1)
            For Each szFile As String In {"error.log", "status.log"}
                Console.WriteLine("log {0}: {1}", szFile, IO.File.ReadAllText(IO.Path.Combine(szLogDir, szFile)).Replace(vbTab, " | ").TrimEnd)
            Next
            Console.WriteLine("SMTPSendLogs: {0}, the server received {1} mail, {2} parts", oLog.SMTPSendLogs(), oSmtp.ReceivedEmailCount, oSmtp.ReceivedEmail(0).MessageParts.Length)
        End Using

        If args.Length >= 2 Then
            Dim lStatus As Integer = New cWinInet().GetURLAsFile(args(0), args(1))
            Console.WriteLine("GET " & args(0) & ": status " & lStatus)
            If IO.File.Exists(args(1)) Then Console.WriteLine(args(1) & ": " & New IO.FileInfo(args(1)).Length & " bytes")
        End If

        g_szProgDir = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, "albevex_service")).FullName
        Dim szServed As String = IO.Directory.CreateDirectory(IO.Path.Combine(g_szProgDir, "krf", "redundancy")).Parent.FullName
        IO.File.WriteAllLines(IO.Path.Combine(szServed, "redundancy", "alaredun.ini"), {"[WinTOTAL]", "Service1=www.primary-host.example/svc/one", "Service2=www.secondary-host.example/svc/two"})
        Dim oServer As New KrfServer(szServed)
        IO.File.WriteAllText(IO.Path.Combine(g_szProgDir, "hosts"), oServer.Host & " www.primary-host.example www.secondary-host.example backup.primary-host.example" & vbLf)
        IO.File.Delete(IO.Path.Combine(g_szProgDir, "alaredun.ini"))
        Dim oService As New cService, nCondition As Integer
        Console.WriteLine("redundancy list {0}: {1} (condition {2})", oService.RedundancyFilePath, oService.LoadRedunURLs("alaredun", nCondition), CType(nCondition, cService.RDREDUN))
        Console.WriteLine("services: {0}, next {1}, next {2}; www.primary-host.example is {3}", oService.Service, oService.NextService, oService.NextService, oService.ResolveHostNameToIP("www.primary-host.example"))
        Console.WriteLine("diagnose: {0}; contract: {1}", oService.diagnose, oService.VerifyContract(GetCustomerNumber))
        oServer.Stop()
        Console.WriteLine("stand-in stopped, diagnose: {0}", oService.diagnose)
    End Sub

End Module

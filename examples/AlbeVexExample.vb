Imports albeVex

''' <summary>
''' Writes an INI value and reads it back (IniReader and ini4), splits and joins a token list
''' (CTokens) and formats a URL (pelrobexDotNetLib). cLog writes an error and a status record to a
''' temp log folder, prints them read back and mails them to an SMTP server on loopback. Given
''' a URL and a file, it gets the URL with
''' cWinInet.GetURLAsFile, saves it to the file and prints the HTTP status (or WinInet error code)
''' and the file's size.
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
    End Sub

End Module

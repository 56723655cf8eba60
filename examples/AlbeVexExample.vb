Imports albeVex

''' <summary>
''' Writes an INI value and reads it back (IniReader and ini4), splits and joins a token list
''' (CTokens) and formats a URL (pelrobexDotNetLib). The INI file is args(0), or one in the temp
''' folder.
''' </summary>
Module AlbeVexExample

    Sub Run(ByVal args() As String)
        Dim szIni As String = If(args.Length > 0, args(0), IO.Path.Combine(IO.Path.GetTempPath, "albevex_example.ini"))
        Dim aszTokens() As String = Nothing

        IniReader.Write(szIni, "Tools", "Dir", "C:\Tools\")
        IniReader.Write(szIni, "Tools", "Interval", "15")
        Console.WriteLine("ini {0}: [Tools] Dir={1} Interval={2}", szIni, _
            New ini4(szIni).GetString("tools", "dir", ""), IniReader.ReadInteger(szIni, "Tools", "Interval", 0))

        Dim nTokens As Integer = CTokens.FillArrayWithTokens(aszTokens, "alpha,""beta,gamma"",delta")
        Console.WriteLine("tokens: {0}, the 2nd {1}, joined again {2}", nTokens, aszTokens(2), CTokens.GetArrayAsTokens(aszTokens, nTokens))

        Console.WriteLine("url: {0}, domain {1}", FormatURL("www.Example.com/Dir/Page.htm", FA.URL), FormatURL("www.Example.com/Dir/Page.htm", FA.DOMAIN))
    End Sub

End Module

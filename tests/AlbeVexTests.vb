Imports System.IO
Imports albeVex

''' <summary>
''' INI files (IniReader, ini4), token lists (CTokens), string, URL and file helpers.
''' </summary>
Public Class AlbeVexTests

    Private Shared Function TempIni() As String
        Return Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N") & ".ini")
    End Function

    <Fact>
    Public Sub IniWrittenAndReadBackAsTheSchedulerDoes()
        Dim szIni As String = TempIni()
        Dim oIni As New ini4(szIni)
        oIni.SetString("ToolsDir", "Dir", "C:\Tools\")
        oIni.Flush()
        ' Write returns True once the value is in the file.
        Assert.True(IniReader.Write(szIni, "Service", "Interval", "30"))
        ' 5000000000 is beyond Integer's upper bound of 2147483647, so only ReadLong can read this
        ' value back.
        IniReader.Write(szIni, "Service", "Size", "5000000000")
        IniReader.Write(szIni, "Service", "Enabled", "true")
        ' The lower-case section and upper-case key match ToolsDir/Dir without regard to case. The
        ' expected text below shows the value replaced in place, with the original "[ToolsDir]"
        ' and "Dir=" spelling kept.
        IniReader.Write(szIni, "toolsdir", "DIR", "D:\Tools\")

        ' CRs are removed so the check holds whatever line ending the writer uses. New sections
        ' are appended at the end, keys keep their write order, and no blank line is put between
        ' sections.
        Assert.Equal("[ToolsDir]" & vbLf & "Dir=D:\Tools\" & vbLf & "[Service]" & vbLf & "Interval=30" & vbLf & "Size=5000000000" & vbLf & "Enabled=true" & vbLf,
                     File.ReadAllText(szIni).Replace(vbCr, ""))
        ' ini4 also looks up section and key without regard to case.
        Assert.Equal("D:\Tools\", New ini4(szIni).GetString("TOOLSDIR", "dir", ""))
        Assert.Equal(30, IniReader.ReadInteger(szIni, "Service", "Interval", 0))
        Assert.Equal(5000000000L, IniReader.ReadLong(szIni, "Service", "Size", 0))
        Assert.True(IniReader.ReadBoolean(szIni, "Service", "Enabled", False))
        ' Entries come back as raw "key=value" lines in file order, found by a lower-case section
        ' name.
        Assert.Equal({"Interval=30", "Size=5000000000", "Enabled=true"}, IniReader.ReadAllINIEntries(szIni, "service"))
        ' Section names keep the case and order in which they were first written.
        Assert.Equal({"ToolsDir", "Service"}, IniReader.GetSectionNames(szIni).ToArray)
    End Sub

    <Fact>
    Public Sub IniMissingFileSectionKeyOrBadValueGivesDefault()
        Dim szIni As String = TempIni()
        ' TempIni names a file that does not exist, so every read below runs against a missing
        ' file.
        Assert.Equal("def", IniReader.ReadString(szIni, "S", "K", "def"))
        ' A missing file gives Nothing here, while an existing file without the section gives an
        ' empty array (see the end of this test).
        Assert.Null(IniReader.ReadAllINIEntries(szIni, "S"))
        Assert.Empty(IniReader.GetSectionNames(szIni))
        ' Reading never creates the file.
        Assert.False(File.Exists(szIni))

        ' This file has a comment line, spaces around key and value, a quoted value, a blank line
        ' and a second section.
        File.WriteAllText(szIni, "; comment" & vbCrLf & "[S]" & vbCrLf & " K = ""quoted value"" " & vbCrLf & "N=x1" & vbCrLf & vbCrLf & "[T]" & vbCrLf & "Z=0" & vbCrLf)
        ' Key and value are trimmed and the surrounding quotes dropped before the value is
        ' returned.
        Assert.Equal("quoted value", IniReader.ReadString(szIni, "s", "k", "def"))
        ' The fifth argument caps the length: "quoted value" cut to 4 characters gives "quot".
        Assert.Equal("quot", IniReader.ReadString(szIni, "S", "K", "def", 4))
        Assert.Equal("def", IniReader.ReadString(szIni, "X", "K", "def"))
        ' Z exists only in [T], so the search for it stops at the end of [S].
        Assert.Equal("def", IniReader.ReadString(szIni, "S", "Z", "def"))
        ' "x1" is not a number, so ReadInteger and ReadLong return their defaults 7 and 8.
        Assert.Equal(7, IniReader.ReadInteger(szIni, "S", "N", 7))
        Assert.Equal(8L, IniReader.ReadLong(szIni, "S", "N", 8))
        ' ReadBoolean returns its default for "x1", and "0" below reads as False.
        Assert.True(IniReader.ReadBoolean(szIni, "S", "N", True))
        Assert.False(IniReader.ReadBoolean(szIni, "T", "Z", True))
        Assert.Empty(IniReader.ReadAllINIEntries(szIni, "X"))
    End Sub

    <Fact>
    Public Sub IniDeleteKeyAndSection()
        Dim szIni As String = TempIni()
        ' The file uses LF-only endings and has a blank line between sections.
        File.WriteAllText(szIni, "[A]" & vbLf & "K1=1" & vbLf & "K2=2" & vbLf & vbLf & "[B]" & vbLf & "K1=3" & vbLf)
        ' Section and key match without regard to case; the second delete finds nothing and
        ' returns False.
        Assert.True(IniReader.DeleteKey(szIni, "a", "k1"))
        Assert.False(IniReader.DeleteKey(szIni, "A", "K1"))
        Assert.Equal({"K2=2"}, IniReader.ReadAllINIEntries(szIni, "A"))
        ' K1 in [B] is untouched by the delete in [A].
        Assert.Equal(3, IniReader.ReadInteger(szIni, "B", "K1", 0))

        ' The new key lands inside [A], after K2, even though [B] follows in the file.
        IniReader.Write(szIni, "A", "K3", "x")
        Assert.Equal({"K2=2", "K3=x"}, IniReader.ReadAllINIEntries(szIni, "A"))
        ' The section header and all its entries go; a second delete returns False.
        Assert.True(IniReader.DeleteSection(szIni, "A"))
        Assert.False(IniReader.DeleteSection(szIni, "A"))
        Assert.Equal({"B"}, IniReader.GetSectionNames(szIni).ToArray)
        ' The deleted section's keys now read as the default, while [B] is intact.
        Assert.Equal(0, IniReader.ReadInteger(szIni, "A", "K2", 0))
        Assert.Equal(3, IniReader.ReadInteger(szIni, "B", "K1", 0))
    End Sub

    <Fact>
    Public Sub TokenListSplitAndJoined()
        Dim szList As String = ""
        ' Both helpers change the ByRef list. A comma is put only between tokens, so starting from
        ' "" the first append gives "b", not ",b".
        CTokens.AppendNextToken(szList, "b")
        CTokens.AppendNextToken(szList, "c")
        CTokens.PrependNextToken(szList, "a")
        Assert.Equal("a,b,c", szList)
        Assert.Equal(3, CTokens.HowManyTokens(szList))

        Dim lb As New ListBox
        ' FillListWithTokens is an instance method, hence the New CTokens().
        Call New CTokens().FillListWithTokens(lb, szList)
        Assert.Equal({"a", "b", "c"}, lb.Items.Cast(Of String).ToArray)
        lb.Items.Add("d")
        ' The joined text includes every list item, also the one added after filling.
        Assert.Equal("a,b,c,d", CTokens.GetListAsTokens(lb))

        ' The first token is returned and removed from the list together with its comma.
        Assert.Equal("a", CTokens.RemoveNextToken(szList))
        Assert.Equal("b,c", szList)
        Assert.Equal("b", CTokens.RemoveNextTokenDelim(szList, ","))
        ' Counts occurrences of the character: two dots.
        Assert.Equal(2, CTokens.CountChar("a.b.c", "."))
    End Sub

    <Fact>
    Public Sub ProtectedTokenKeptWhole()
        Dim szList As String = "x"
        ' A token holding a comma or a quote is wrapped in quotes with inner quotes doubled. A
        ' plain token like "x" stays bare, and an empty token becomes two quote characters.
        CTokens.AppendNextToken(szList, "a,b")
        CTokens.PrependNextToken(szList, "say ""hi"", ok")
        CTokens.AppendNextToken(szList, "")
        Assert.Equal("""say """"hi"""", ok"",x,""a,b"",""""", szList)
        ' Commas inside quotes are not separators, so the list holds 4 tokens.
        Assert.Equal(4, CTokens.HowManyTokens(szList))
        ' RemoveNextToken undoes the protection. After the last token the list is the empty
        ' string.
        Assert.Equal("say ""hi"", ok", CTokens.RemoveNextToken(szList))
        Assert.Equal("x", CTokens.RemoveNextToken(szList))
        Assert.Equal("a,b", CTokens.RemoveNextToken(szList))
        Assert.Equal("", CTokens.RemoveNextToken(szList))
        Assert.Equal("", szList)
        ' With False as the second argument the quoted input comes back unchanged.
        Assert.Equal("""a,b""", CTokens.UnProtectStringEx("""a,b""", False))
    End Sub

    <Fact>
    Public Sub TokenArraysAreOneBased()
        Dim aszTokens() As String = Nothing
        ' The ByRef array is sized so that tokens start at index 1 and slot 0 stays Nothing. The
        ' return value is the token count, 3, with the quoted "b,c" kept as one token.
        Assert.Equal(3, CTokens.FillArrayWithTokens(aszTokens, "a,""b,c"",d"))
        Assert.Equal({Nothing, "a", "b,c", "d"}, aszTokens)
        ' Joins elements 1 to 2 and quotes "b,c" again because it holds a comma.
        Assert.Equal("a,""b,c""", CTokens.GetArrayAsTokens(aszTokens, 2))
    End Sub

    <Fact>
    Public Sub HelpersFormatUrlSplitFileNameFindProcessCopyData()
        ' The path is lowered to "/dir/page.htm" while scheme, host and port stay as given.
        Assert.Equal("https://host:8080/dir/page.htm", FormatURL("https://host:8080/Dir/Page.htm", FA.URL))
        ' DRVPATH gives drive plus folder with the trailing backslash.
        Assert.Equal("C:\Tools\", FileNamePart(FNP.DRVPATH, "C:\Tools\tool.ini"))
        ' The count of running processes with the given name: 1 for this test process, 0 for a
        ' name nothing runs under.
        Assert.Equal(1, FindProcess(Process.GetCurrentProcess.ProcessName))
        Assert.Equal(0, FindProcess("C:\bin\no_such_process_" & Guid.NewGuid.ToString("N") & ".exe"))

        Dim msFrom As New MemoryStream(New Byte() {1, 2, 3})
        Dim msTo As New MemoryStream
        ' Copies from msFrom's current position, which is 0 for a new MemoryStream.
        CopyData(msFrom, msTo)
        Assert.Equal(New Byte() {1, 2, 3}, msTo.ToArray)
        ' 53 is the VB run-time error number for file not found; TempIni's file does not exist.
        Assert.Equal(53, alaOpenFile(TempIni(), "r", 0))
    End Sub

    <Fact>
    Public Sub EncryptedTextDecryptsWithItsKey()
        For Each szKey As String In {"K3y!", "SRVC"}
            For Each szPlain As String In {"Hello, World 123!", "pass word~", "abc"}
                ' The text survives a round trip through both 4-character keys.
                Assert.Equal(szPlain, DecryptAscii(EnCryptAscii(szPlain, szKey), szKey))
            Next
        Next
        ' A 3-character key yields "" instead of cipher text.
        Assert.Equal("", EnCryptAscii("abc", "wxy"))
        ' Decrypting with a key other than the one used yields "".
        Assert.Equal("", DecryptAscii(EnCryptAscii("abc", "wxyz"), "wxyzz"))
    End Sub

    <Fact>
    Public Sub FormatUrlAndFileNamePartKinds()
        Dim szUrl As String = "www.Example.com:81/Dir/Page.htm"
        Assert.Equal({"http://www.Example.com:81/dir/page.htm", "Example.com", "www.Example.com", "com", "Example", "ftp://www.Example.com/dir/page.htm", "https://www.Example.com/dir/page.htm"},
                     [Enum].GetValues(GetType(FA)).Cast(Of FA).Select(Function(k) FormatURL(szUrl, k)).ToArray)
        ' An IP address is returned whole as the domain, not split at its dots.
        Assert.Equal("10.1.2.3", FormatURL("10.1.2.3/a", FA.DOMAIN))

        ' FNP values are flags: NODELIM with DRVPATH drops the trailing backslash.
        Dim aKinds() As FNP = {FNP.DRV, FNP.PATH, FNP.NAME, FNP.EXT, FNP.NAMEEXT, FNP.ALLBUTEXT, FNP.DRVPATH Or FNP.NODELIM}
        ' Only the last dot starts the extension, so the name is "n.x" and the extension is
        ' ".ini".
        Assert.Equal({"C:", "\a\b\", "n.x", ".ini", "n.x.ini", "C:\a\b\n.x", "C:\a\b"}, aKinds.Select(Function(k) FileNamePart(k, "C:\a\b\n.x.ini")).ToArray)
        ' no drive, no extension
        Assert.Equal({"", ""}, {FileNamePart(FNP.DRV, "/usr/run"), FileNamePart(FNP.EXT, "/usr/run")})
    End Sub

End Class

Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Web
Imports System.IO
Imports System.Drawing.Imaging

Imports torteBex.pelrobexMsgBox


Public Module pelrobexDotNetLib

#Region "Windows constants"
    Public Const SHGFI_ICON As Integer = &H100
    Public Const SHGFI_SMALLICON As Integer = &H1
    ''' <summary>
    ''' SHGFI_LARGEICON is zero, so SHGetFileInfo returns the large icon whenever SHGFI_SMALLICON is
    ''' left out of the flags.
    ''' </summary>
    Public Const SHGFI_LARGEICON As Integer = &H0
    Public Const SPI_SETDESKWALLPAPER As Integer = 20
    ''' <summary>
    ''' 3 combines SPIF_UPDATEINIFILE (1) and SPIF_SENDWININICHANGE (2): the change is saved and
    ''' broadcast.
    ''' </summary>
    Public Const SPIF_SENDCHANGE As Integer = &H3
    '' The [SHFILEINFO] structure
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure SHFILEINFO
        ''' <summary>
        ''' Field order and the 260 and 80 character widths must match the native structure.
        ''' CharSet.Auto has to agree with the Auto declaration of SHGetFileInfo so both use the
        ''' same character width.
        ''' </summary>
        Public hIcon As IntPtr           '' : handle to the icon that represents the file
        Public iIcon As Integer          '' : index of the icon
        Public dwAttributes As Integer   '' : SFGAO_ flags
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=260)> Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=80)> Public szTypeName As String
    End Structure
#End Region

    'Module wide globals
    Public g_log As cLog
    Public g_szProgDir As String
    Public g_bBeta As Boolean
    Public g_bContractVerified As Boolean


#Region " Win API declares "
    ''' <summary>
    ''' Auto binds to the Unicode entry points on NT-based Windows, so strings cross as UTF-16.
    ''' </summary>
    Public Declare Auto Function GetPrivateProfileInt Lib "kernel32.dll" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    Public Declare Auto Function WritePrivateProfileString Lib "kernel32.dll" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Public Declare Auto Function GetPrivateProfileString Lib "kernel32.dll" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' nSize counts characters, not bytes, and with the Unicode entry point each character fills
    ''' two bytes of the buffer. The result is a list of zero-separated strings ending in a double
    ''' zero.
    ''' </summary>
    Public Declare Auto Function GetPrivateProfileSection Lib "kernel32.dll" (ByVal lpApplicationName As String, ByVal lpReturnedString As Byte(), ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Auto Function GetPrivateProfileSectionNames Lib "kernel32.dll" (ByVal lpszReturnBuffer As Byte(), ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Auto Function WritePrivateProfileSection Lib "kernel32.dll" (ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Public Declare Auto Function SendMessage Lib "user32" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Every process that registers the same string gets the same message number, which lets
    ''' separate programs agree on it.
    ''' </summary>
    Public Declare Auto Function RegisterWindowMessage Lib "user32" (ByVal lpString As StringBuilder) As IntPtr

    ''' <summary>
    ''' The overloads let IntPtr.Zero stand for a null class name or window name. The Integer
    ''' overload passes a class atom in place of the name.
    ''' </summary>
    Public Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Public Declare Auto Function FindWindow Lib "user32" (ByVal atom As Integer, ByVal lpWindowName As String) As IntPtr
    Public Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As String, ByVal lpWindowName As IntPtr) As IntPtr
    Public Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As IntPtr, ByVal lpWindowName As String) As IntPtr

    Public Declare Auto Function PostMessage Lib "user32" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
    Public Declare Auto Function SystemParametersInfo Lib "user32" (ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As String, ByVal fuWinIni As Integer) As Integer

    Public Declare Auto Function GetComputerName Lib "kernel32" (ByVal lpBuffer As StringBuilder, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' The byte array is read as a C string, so it must end with a zero byte. An unparsable address
    ''' returns -1, which is also the value for 255.255.255.255.
    ''' </summary>
    <DllImport("wsock32.dll", EntryPoint:="inet_addr", CharSet:=CharSet.Auto)>
    Public Function InetAddr(ByVal cp As Byte()) As Integer
    End Function
    ''' <summary>
    ''' cbFileInfo should be Marshal.SizeOf(SHFILEINFO) so the native side knows how much it may
    ''' write.
    ''' </summary>
    Public Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
#End Region

#Region " StripTokens Flags "
    ''' <summary>
    ''' LEFT Or RIGHT (3) strips both ends.
    ''' </summary>
    <Flags()>
    Public Enum STRIP
        LEFT = &H1
        RIGHT = &H2
    End Enum
#End Region

#Region " File Name Part "

    ''' <summary>
    ''' Not marked Flags. DIR and DRVDIR are aliases of PATH and DRVPATH, and ALLBUTEXT is 7.
    ''' </summary>
    Public Enum FNP
        DRV = &H1
        PATH = &H2
        DIR = PATH
        DRVPATH = DRV Or PATH
        DRVDIR = DRVPATH
        NAME = &H4
        ''' <summary>
        ''' EXT (5) and NAMEEXT (6) are not single bits: 5 equals DRV Or NAME and 6 equals PATH Or
        ''' NAME, so these parts can't be told apart by masking.
        ''' </summary>
        EXT = &H5
        NAMEEXT = &H6
        ALLBUTEXT = DRVPATH Or NAME
        NODELIM = &H20
    End Enum

#End Region

#Region " Format URL Flags "

    ''' <summary>
    ''' Members run 1 to 7, so 0 is not a valid format type.
    ''' </summary>
    Public Enum FA ' format address
        URL = 1
        DOMAIN
        HOST
        TLD
        MLD
        FTP
        SSL
    End Enum

#End Region

#Region " String encryption/decryption functions "

    ''' <summary>
    ''' Reverses pairs produced by EnCryptAscii. Each output character comes from two input
    ''' characters, and the key must be the same 4 characters used to encrypt.
    ''' </summary>
    Public Function DecryptAscii(ByVal szCrypt As String, ByVal szKey As String) As String

        Dim i As Integer
        Dim nKey As Integer
        Dim nKeyPos As Integer
        Dim nCharEncrypt As Integer
        Dim nChar As Integer
        Dim nCharTotal As Integer
        Dim szBuf As String
        Dim szPlain As String

        ' check for valid key length
        If (szKey.Length <> 4) Then Return ""

        ' key characters
        For i = 0 To 3
            ' The key value is the sum of the four character codes reduced Mod 96, e.g. "ABCD" is
            ' 65+66+67+68 = 266, and 266 Mod 96 = 74.
            nKey = nKey + AscMid(szKey, i)
        Next i
        nKey = nKey Mod 96

        nCharTotal = 0

        ' convert each pair of encrypted characters to a single character
        For i = 0 To szCrypt.Length - 1 Step 2
            ' szCrypt must have an even length; an odd trailing character makes Substring throw.
            szBuf = szCrypt.Substring(i, 2)

            ' subtract the 1,000 that the check bit tells of to get the encrypted value
            Select Case AscMid(szBuf, 0)
                Case 13
                    nCharEncrypt = AscW(szBuf.Chars(1)) - 1000 ' plus-negative check bit
                Case 215
                    nCharEncrypt = AscW(szBuf.Chars(1)) ' plus-positive check bit
                Case 35
                    nCharEncrypt = AscW(szBuf.Chars(1)) - 1000 ' zero-positive check bit
            End Select

            ' remove encryption
            nKeyPos = (2 + nCharTotal) Mod 4
            nChar = (nCharEncrypt - nKey + 4 - (AscMid(szKey, nKeyPos) + nKeyPos)) \ 5
            ' A single +96 wrap maps -96 to -1 into 0 to 95, so Chr(nChar + 32) lands in 32 to
            ' 127.
            If (nChar < 0) Then nChar += 96
            szPlain = String.Concat(szPlain, Chr(nChar + 32))

            ' produce new key
            nCharTotal += nChar
            ' nKey and nCharTotal must advance exactly as in EnCryptAscii, so pairs decode only in
            ' order from the start.
            nKey = (nKey + (2 * nChar)) Mod 96
        Next i

        ' An empty szCrypt returns Nothing, not an empty string, since szPlain is never assigned.
        Return szPlain

    End Function
    ''' <summary>
    ''' Asc goes through the system ANSI code page, so codes above 127 depend on the machine's
    ''' locale. A position past the end throws.
    ''' </summary>
    Private Function AscMid(ByVal sz As String, ByVal nPos As Integer) As Integer

        Return Asc(sz.Substring(nPos, 1))

    End Function
    ''' <summary>
    ''' Each plain character becomes two characters: a marker followed by the encoded value. Any key
    ''' length other than 4 returns an empty string, and a Nothing key throws.
    ''' </summary>
    Public Function EnCryptAscii(ByVal szPlain As String, ByVal szKey As String) As String

        Dim i As Integer
        Dim nKey As Integer
        Dim nKeyPos As Integer
        Dim nChar As Integer
        Dim nCharEncrypt As Integer
        Dim nCharTotal As Integer
        Dim szCrypt As String

        ' check for valid key length
        If (szKey.Length <> 4) Then Return ""

        ' key characters
        For i = 0 To 3
            ' Same key derivation as DecryptAscii, e.g. "ABCD" gives 266 Mod 96 = 74.
            nKey = nKey + AscMid(szKey, i)
        Next i
        nKey = nKey Mod 96

        nCharTotal = 0

        ' convert each plain text character to an encrypted pair of characters
        For i = 0 To szPlain.Length - 1

            ' perform encryption
            nChar = AscMid(szPlain, i) - 32
            ' The key character used shifts with the sum of earlier characters, e.g. after "A"
            ' (nChar 33) the next position is (2 + 33) Mod 4 = 3.
            nKeyPos = (2 + nCharTotal) Mod 4
            nCharEncrypt = nKey + (4 * nChar) - 4 + nChar + (AscMid(szKey, nKeyPos) + nKeyPos)

            ' determine check bit
            Select Case nCharEncrypt
                ' The marker character records which range the value fell in, so DecryptAscii can
                ' tell how it was shifted.
                Case Is < 0
                    szCrypt = String.Concat(szCrypt, Chr(&HD)) ' plus-negative check bit
                    nCharEncrypt += 1000
                Case 0 To 95
                    szCrypt = String.Concat(szCrypt, Chr(&HD7)) ' plus-positive check bit
                Case Else
                    szCrypt = String.Concat(szCrypt, Chr(&H23)) ' zero-positive check bit
                    nCharEncrypt += 1000
            End Select
            szCrypt = String.Concat(szCrypt, ChrW(nCharEncrypt))

            ' produce new key
            nCharTotal += nChar
            ' Continuing the example, key 74 after "A" becomes (74 + 66) Mod 96 = 44.
            nKey = (nKey + (2 * nChar)) Mod 96
        Next i

        ' An empty szPlain returns Nothing, since szCrypt is never assigned.
        Return szCrypt

    End Function

#End Region

#Region " Process Status "
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '            """" FindProcess """"                   *
    '                                                    *
    '              said name to check for                *
    '                                                    *
    ' returns  1  process is running                     *
    '          0  process doesn't exist                  *
    '          n  error code from function called        *
    '                                                    *
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function FindProcess(ByVal szName As String) As Integer
        Try
            ' a file name such as "C:\Tools\notepad.exe" is looked up as the process "notepad"
            szName = FileNamePart(FNP.NAMEEXT, szName)
            If LCase(FileNamePart(FNP.EXT, szName)) = ".exe" Then szName = FileNamePart(FNP.NAME, szName)
            Return If(Process.GetProcessesByName(szName).Length > 0, 1, 0)
        Catch ex As Exception
            Return Marshal.GetHRForException(ex)
        End Try
    End Function

#End Region

#Region " Testing "

    ''' <summary>
    ''' Opens szFile as file number f, the mode by its first letter: "r" or "i" Input, "w" or "o"
    ''' Output, "a" Append, "b" Binary. Returns 0, or the error number with f 0. The number is one of
    ''' this library's VB file numbers (FileOpen keeps them per assembly).
    ''' </summary>
    Public Function alaOpenFile(ByRef szFile As String, ByRef szMode As String, ByRef f As Integer) As Integer
        Dim nMode As OpenMode
        Select Case LCase(Left(szMode, 1))
            Case "w", "o"
                nMode = OpenMode.Output
            Case "a"
                nMode = OpenMode.Append
            Case "b"
                nMode = OpenMode.Binary
            Case Else
                nMode = OpenMode.Input
        End Select
        Try
            f = FreeFile()
            FileOpen(f, szFile, nMode)
            Return 0
        Catch ex As Exception
            f = 0
            Return Err.Number
        End Try
    End Function

#End Region

    Public Function FromASCIIByteArray(ByVal characters() As Byte) As String
        ' Convert a byte array containing only ASCII-encoded bytes
        '  into a string.
        Dim enc As ASCIIEncoding = New ASCIIEncoding()
        ' Bytes above 127 come back as "?". A Nothing array throws.
        Return enc.GetString(characters)
    End Function

    Public Function ToASCIIByteArray(ByVal UniString As String) As Byte()

        ' Convert a Unicode string into a byte array containing only
        '  ASCII-encoded characters.
        Dim enc As ASCIIEncoding = New ASCIIEncoding()
        ' Characters outside ASCII become "?" (63), so the round trip can lose data.
        Return enc.GetBytes(UniString)

    End Function

    Public Function GetCustomerNumber() As String
        ' the customer's ClientID in ELDEFEN.INI
        Return cSettings.GetcSettings.ClientID
    End Function

#Region " String Token Handling "

    ''' <summary>
    ''' Removes at most one delimiter from each side named by pnSide.
    ''' </summary>
    Public Function StripTokens(ByVal pszSource As String, ByVal pnSide As STRIP, ByVal pcDelims As Char()) As String

        Return StripTokens(pszSource, pnSide, pcDelims, False)

    End Function

    ''' <summary>
    ''' With pfAll False only one delimiter per side goes, e.g. "//a//" stripped on both sides with
    ''' "/" gives "/a/". With pfAll True it gives "a". A Nothing source throws.
    ''' </summary>
    Public Function StripTokens(ByVal pszSource As String, ByVal pnSide As STRIP, ByVal pcDelims As Char(), ByVal pfAll As Boolean) As String

        Dim nPos As Integer

        If (pnSide And STRIP.LEFT) Then
            ' Do ... Loop While always runs once; pfAll only decides whether it repeats.
            Do
                ' The length test must come before Chars(0) so that stripping down to an empty
                ' string stops instead of throwing.
                If (pszSource.Length > 0 AndAlso pcDelims.Contains(pszSource.Chars(0))) Then
                    ' delimiter found
                    pszSource = pszSource.Remove(0, 1)
                Else
                    Exit Do
                End If
            Loop While pfAll
        End If

        If (pnSide And STRIP.RIGHT) Then
            Do
                ' The left pass may have emptied the string, which makes nPos -1 and ends the
                ' loop.
                nPos = pszSource.Length - 1
                If (nPos >= 0 AndAlso pcDelims.Contains(pszSource.Chars(nPos))) Then
                    ' delimiter found
                    pszSource = pszSource.Remove(nPos)
                Else
                    Exit Do
                End If
            Loop While pfAll
        End If

        Return pszSource

    End Function

#End Region

#Region " Parse Host URL "

    Public Function IsIp(ByVal address As String) As Boolean

        Dim bytes() As String = address.Split("."c)

        ' do we have 4 sets of numbers?
        Return (bytes.Length = 4 AndAlso _
            Integer.TryParse(bytes(0), 0) AndAlso Integer.TryParse(bytes(1), 0) AndAlso Integer.TryParse(bytes(2), 0) AndAlso Integer.TryParse(bytes(3), 0))

    End Function

    ''' <summary>
    ''' Returns only the host; the other parts are dropped.
    ''' </summary>
    Public Sub SplitURL(ByVal address As String, ByRef host As String)

        Dim szHost As String = ""
        Dim szPath As String = ""
        Dim szPage As String = ""
        Dim szPathPage As String = ""
        Dim szProtocol As String = ""
        Dim szPort As String

        SplitURL(address, szHost, szPath, szPage, szPathPage, szProtocol, szPort)

        host = szHost

    End Sub

    Public Sub SplitURL(ByVal szURL As String, ByRef szHost As String, ByRef szPath As String, ByRef szPage As String, ByRef szPathPage As String, ByRef szProtocol As String, ByRef szPort As String)
        Dim i As Integer
        Dim j As Integer
        Dim nLeft As Integer
        Dim nLen As Integer
        Dim nIndex As Integer
        Dim szBuf As String

        szBuf = szURL

        ' find first colon, which may be the protocol or the port number
        i = szBuf.IndexOf(":"c)
        ' A colon at index 0 is ignored.
        If (i > 0) Then
            ' found first colon, check for protocol
            nLeft = szBuf.Length - szBuf.Substring(i + 1).Length
            If (szBuf.Length >= 7 AndAlso szBuf.Substring(0, 7) = "http://") Then
                ' protocol field exists
                szProtocol = "http"
                szBuf = szBuf.Substring(7)
            ElseIf (szBuf.Length >= 8 AndAlso szBuf.Substring(0, 8) = "https://") Then
                ' protocol field exists
                szProtocol = "https"
                szBuf = szBuf.Substring(8)
            ElseIf (szBuf.Length >= 6 AndAlso szBuf.Substring(0, 6) = "ftp://") Then
                ' protocol field exists
                szProtocol = "ftp"
                szBuf = szBuf.Substring(6)
            End If
            If (szBuf.Length > 0) Then
                ' find next colon, which may be the port number
                i = szBuf.LastIndexOf(":"c)
                ' LastIndexOf takes the last colon as the port separator, so nLeft is i + 1, the
                ' index just past it.
                If (i > 0) Then
                    ' found second colon, increment 1 to include it in length of left part
                    nLeft = szBuf.Length - szBuf.Substring(i + 1).Length
                    ' find end of host: the first slash after the port, which stays with the path
                    j = szBuf.IndexOf("/"c, i)
                    If (j > 0) Then
                        ' found end of host, the port ends before the slash
                        nLen = j
                    Else
                        ' With no slash, the port runs to the end of the string.
                        nLen = szBuf.Length
                    End If
                    ' get substring of port number (don't increment start position or decrement length)
                    ' check to make sure there is a valid port number
                    szPort = szBuf.Substring(nLeft, nLen - nLeft)
                    If (Integer.TryParse(szPort, 0)) Then
                        ' nLeft - 1 drops the colon along with the port.
                        szBuf = String.Concat(szBuf.Substring(0, nLeft - 1), szBuf.Substring(nLen))
                    Else
                        ' When the port doesn't parse, szBuf keeps the colon and the text after
                        ' it.
                        szPort = ""
                    End If
                End If
            End If
        End If

        ' the partial URL is now szBuf
        i = szBuf.IndexOf("/"c)
        ' A slash at index 0 is not a host end, so the whole string becomes the host.
        If (i > 0) Then
            ' extract the host from the hostpath part of the URL
            nLeft = szBuf.Length - szBuf.Substring(i + 1).Length
            ' The host stops before the slash, and the slash is left out of szPath as well.
            szHost = szBuf.Substring(0, nLeft - 1)
            ' check to see if there is a path or file
            szPath = szBuf.Substring(nLeft)
            nLen = szPath.Length
            ' "host/" leaves an empty path, so szPage and szPathPage are not assigned.
            If (nLen > 0) Then
                ' file exists
                nIndex = szPath.LastIndexOf("/"c)
                ' The path and page are lowercased; the host keeps its case.
                If (nIndex > 0) Then
                    ' A trailing slash means the whole path is a directory and there is no page.
                    If (nLen <> nIndex + 1) Then
                        ' file exists
                        szPage = szPath.Substring(nIndex + 1).ToLower
                        ' rebuild page path
                        szPath = szPath.Substring(0, nIndex + 1).ToLower
                    Else
                        ' no file, rebuild path
                        szPath = szPath.Substring(0, nLen).ToLower
                    End If
                Else
                    ' file exists, no path
                    szPage = szPath.ToLower
                    ' With no inner slash, the whole remainder is the page.
                    szPath = ""
                End If

                If (szPage <> "") Then
                    szPathPage = String.Concat(szPath, szPage)
                Else
                    szPathPage = szPath
                End If
            End If
        Else
            ' found only host
            szHost = szBuf
        End If
    End Sub

    ''' <summary>
    ''' E.g. for "www.Example.com/Dir/Page.htm": URL "http://www.Example.com/dir/page.htm" (the
    ''' address's own protocol and port kept), DOMAIN "Example.com", HOST "www.Example.com", TLD
    ''' "com", MLD "Example", FTP and SSL the URL as ftp:// and https://. An IP address is its own
    ''' domain, with no TLD or MLD.
    ''' </summary>
    Public Function FormatURL(ByVal pszAddress As String, ByVal pFormatType As FA) As String
        Dim szHost As String = ""
        Dim szPath As String = ""
        Dim szPage As String = ""
        Dim szPathPage As String = ""
        Dim szProtocol As String = ""
        Dim szPort As String = ""

        SplitURL(pszAddress, szHost, szPath, szPage, szPathPage, szProtocol, szPort)
        Dim aszLevels() As String = If(IsIp(szHost), New String() {szHost}, szHost.Split("."c))
        Dim nLevels As Integer = aszLevels.Length

        Select Case pFormatType
            Case FA.URL
                If (szProtocol = "") Then szProtocol = "http"
                If (szPort <> "") Then szHost = String.Concat(szHost, ":", szPort)
                Return String.Concat(szProtocol, "://", szHost, "/", szPathPage)
            Case FA.DOMAIN
                Return If(nLevels > 1, String.Concat(aszLevels(nLevels - 2), ".", aszLevels(nLevels - 1)), szHost)
            Case FA.HOST
                Return szHost
            Case FA.TLD
                Return If(nLevels > 1, aszLevels(nLevels - 1), "")
            Case FA.MLD
                Return If(nLevels > 1, aszLevels(nLevels - 2), "")
            Case FA.FTP
                Return String.Concat("ftp://", szHost, "/", szPathPage)
            Case FA.SSL
                Return String.Concat("https://", szHost, "/", szPathPage)
        End Select
        Return ""
    End Function

#End Region

#Region " File Name Parts "

    ''' <summary>
    ''' E.g. for "C:\dir\name.ext": DRV "C:", PATH "\dir\", DRVPATH "C:\dir\", NAME "name", EXT
    ''' ".ext", NAMEEXT "name.ext", ALLBUTEXT "C:\dir\name". "\" and "/" both end a folder; with
    ''' NODELIM the folder's trailing delimiter is left off ("C:\dir").
    ''' </summary>
    Public Function FileNamePart(ByVal nPart As FNP, ByVal szFile As String) As String
        Dim szPart As String
        ' szFile(0 To nDrv - 1) is the drive, szFile(nName) starts the name and szFile(nDot) the
        ' extension
        Dim nDrv As Integer = If(szFile.Length > 1 AndAlso szFile.Chars(1) = ":"c, 2, 0)
        Dim nName As Integer = Math.Max(szFile.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1, nDrv)
        Dim nDot As Integer = szFile.LastIndexOf("."c)
        If (nDot < nName) Then nDot = szFile.Length

        Select Case nPart And Not FNP.NODELIM
            Case FNP.DRV
                szPart = szFile.Substring(0, nDrv)
            Case FNP.PATH
                szPart = szFile.Substring(nDrv, nName - nDrv)
            Case FNP.DRVPATH
                szPart = szFile.Substring(0, nName)
            Case FNP.NAME
                szPart = szFile.Substring(nName, nDot - nName)
            Case FNP.EXT
                szPart = szFile.Substring(nDot)
            Case FNP.NAMEEXT
                szPart = szFile.Substring(nName)
            Case FNP.ALLBUTEXT
                szPart = szFile.Substring(0, nDot)
            Case Else
                szPart = ""
        End Select
        If ((nPart And FNP.NODELIM) = FNP.NODELIM AndAlso (szPart.EndsWith("\") OrElse szPart.EndsWith("/"))) Then
            szPart = szPart.Remove(szPart.Length - 1)
        End If
        Return szPart
    End Function

#End Region

    ''' <summary>
    ''' Copies the rest of FromStream, from its current position, to ToStream.
    ''' </summary>
    Public Sub CopyData(ByVal FromStream As System.IO.Stream, ByVal ToStream As System.IO.Stream)
        FromStream.CopyTo(ToStream)
    End Sub
End Module

Public Class cLog

    Private Const KMAXWIDTH As Integer = 50

#Region "Public Variables and Enums"
    '*    Will be set as an enterprise variable.  This is currently a hard-set variable.
    Public Enum PRODUCT
        '-- These values are unimportant -- for error handling only
        ' documented values
        WINTOTAL = 1
        MERCURY = 2
        VAULT = 3
        ' undocumented
        OTHER = 99
    End Enum
    Public Enum E_STATUS_TYPE
        ST_USER
        ST_VB
        ST_DART
        ST_DATADYNAMICS
    End Enum
    Public Enum E_STATUS_CONTEXT
        SC_GENERAL
        SC_DATABASE
        SC_NET
    End Enum
    Public Enum E_LOG_TYPE
        LT_ERROR
        LT_STATUS
        LT_ACTIVITY
    End Enum

    Private _CodeContext As Integer
    Public Property CodeContext() As Integer
        Set(ByVal value As Integer)
            _CodeContext = value
        End Set
        Get
            Return _CodeContext
        End Get
    End Property
    Private _ModuleCode As Integer
    Public Property ModuleCode() As Integer
        Set(ByVal value As Integer)
            _ModuleCode = value
        End Set
        Get
            Return _ModuleCode
        End Get
    End Property

#End Region

#Region "Private Variables"
    ''' <summary>
    ''' Field widths are fixed in characters. Changing any width, the field order or CharSet changes
    ''' the marshaled size and layout.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
    Private Structure ConfigData
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=6)> Public sVersion As String
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=25)> Public sCustNumber As String
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=50)> Public sProdCode As String
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=50)> Public sFirstName As String
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=50)> Public sLastName As String
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=50)> Public sCompDesc As String
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=50)> Public sCompanyName As String
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=50)> Public sComputerName As String
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=50)> Public sEmail As String
        <Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=50)> Public sPhone As String
        Public lChecksum As Integer
    End Structure
    Private _VerboseMode As Boolean
    Public Property VerboseMode() As Boolean
        Set(ByVal value As Boolean)
            _VerboseMode = value
        End Set
        Get
            Return _VerboseMode
        End Get
    End Property
    Private _CustomerNumber As String
    Public Property CustomerNumber() As String
        Set(ByVal value As String)
            _CustomerNumber = value
        End Set
        Get
            Return _CustomerNumber
        End Get
    End Property
    Private _IniFileName As String
    '*    THe location of the in file.  Initialized from the registry upon class object instantiation
    Public Property INIPath() As String
        Set(ByVal value As String)
            _IniFileName = value
        End Set
        Get
            Return _IniFileName
        End Get
    End Property
    Private _UserName As String
    '*    SYSTEM_USERDOMAIN.SYSTEM_USERNAME IF older than NT 4.0, then just SYSTEM_USERNAME
    Public Property UserName() As String
        Set(ByVal value As String)
            _UserName = value
        End Set
        Get
            Return _UserName
        End Get
    End Property
    Private _UpdateNumber As String
    Public Property UpdateNumber() As String
        Set(ByVal value As String)
            _UpdateNumber = value
        End Set
        Get
            Return _UpdateNumber
        End Get
    End Property
    Private _LogDir As String
    '*    initialized by the INI Path namespace which is in the registry.
    Private _ProgDir As String
    '*     initialized by mercury's code
    Private _szComputerName As String
    '*    Windows assigns a name to the computer that MicroView is running on.  This is assigned using the GetComputerName windows API call.
    Private _bdebug As Boolean
    '*    When true, it forces all status logs to the activity file
    Private _lLogIndex As Integer
    '*    Keeps track of the number of log attempts made so far.
    Private _SMTPServer As String
    Private _SMTPPort As Integer
    Private _MailTo As String
    Private _MailFrom As String
    '*    The mail server, its port and the addresses SMTPSendLogs uses, read by Init.
    Private Shared ReadOnly _LogFiles() As String = {"error.log", "status.log", "activity.log"}
    '*    The file of each E_LOG_TYPE in LogDir, in the enum's order.
    Public Property ProgramDir() As String
        Set(ByVal value As String)
            _ProgDir = value
        End Set
        Get
            Return _ProgDir
        End Get
    End Property

    Public WriteOnly Property debug_mode() As Boolean
        Set(ByVal value As Boolean)
            _bdebug = value
        End Set
    End Property
#End Region

#Region "Public Variables and Enums"
    Private Const KMINWIDTH As Integer = 192 '*    not for dll
    Private Const KMINHEIGHT As Integer = 130 '*    not for dll

    Public Property LogDir() As String
        Set(ByVal value As String)
            ' Appends a trailing backslash so file names can be concatenated directly, e.g. "Logs"
            ' becomes "Logs\". An empty value stays empty, and Nothing throws on Length.
            If ((value.Length > 0) AndAlso Not (String.Compare(value.Substring(value.Length - 1, 1), "\") = 0)) Then
                value = String.Concat(value, "\")
            End If
            _LogDir = value

            'check for existence of log file before writing anything to it
            Call VerifyLogDir()
        End Set
        Get
            Return _LogDir
        End Get
    End Property

#End Region

#Region "Initialize"
    Public Sub Init(ByVal PRODUCTID As PRODUCT)
        ' Uses the current INIPath and the "Logging" section, so INIPath should be set first.
        Init(PRODUCTID, _IniFileName, "Logging")

    End Sub
    Public Sub Init(ByVal PRODUCTID As PRODUCT, ByVal szINI As String, ByVal szSec As String)

        ' This overload always uses module code 100.
        Call Init(PRODUCTID, 100, szINI, szSec)

    End Sub
    ''' <summary>
    ''' Reads the section szSec of szINI: LogDir (the log folder, by default Logs in the program's
    ''' folder), Verbose (status records go to the activity file), SMTPServer, SMTPPort (25), MailTo
    ''' and MailFrom (MailTo). Mercury's customer number comes from its config file in ProgramDir.
    ''' </summary>
    Public Sub Init(ByVal PRODUCTID As PRODUCT, ByVal lModuleCode As Integer, ByVal szINI As String, ByVal szSec As String)
        _ModuleCode = lModuleCode
        _IniFileName = szINI
        _szComputerName = Environment.MachineName
        If String.IsNullOrEmpty(_UserName) Then _UserName = Environment.UserDomainName & "." & Environment.UserName
        If PRODUCTID = PRODUCT.MERCURY AndAlso Not String.IsNullOrEmpty(_ProgDir) Then _CustomerNumber = GetMercuryCustomerNumber(_ProgDir)

        _VerboseMode = IniReader.ReadBoolean(szINI, szSec, "Verbose", False)
        _SMTPServer = IniReader.ReadString(szINI, szSec, "SMTPServer", "")
        _SMTPPort = IniReader.ReadInteger(szINI, szSec, "SMTPPort", 25)
        _MailTo = IniReader.ReadString(szINI, szSec, "MailTo", "")
        _MailFrom = IniReader.ReadString(szINI, szSec, "MailFrom", _MailTo)
        LogDir = IniReader.ReadString(szINI, szSec, "LogDir", Application.StartupPath & "\Logs")
    End Sub


#End Region

#Region "elog"
    Public Function elog(ByVal function_code As Integer, ByVal status_type As E_STATUS_TYPE, ByVal Status As Integer) As Boolean

        ' Defaults to SC_GENERAL, code context -1 and an empty error string.
        Return elog(function_code, status_type, Status, E_STATUS_CONTEXT.SC_GENERAL, -1)

    End Function
    Public Function elog(ByVal function_code As Integer, ByVal status_type As E_STATUS_TYPE, ByVal Status As Integer, ByVal status_context As E_STATUS_CONTEXT, ByVal code_context As Integer) As Boolean

        Return elog(function_code, status_type, Status, status_context, code_context, "")

    End Function
    Public Function elog(ByVal function_code As Integer, ByVal status_type As E_STATUS_TYPE, ByVal Status As Integer, ByVal status_context As E_STATUS_CONTEXT, ByVal code_context As Integer, ByVal errstring As String) As Boolean

        Return debug_log(E_LOG_TYPE.LT_ERROR, function_code, status_type, Status, status_context, code_context, errstring)

    End Function
#End Region

#Region "slog"
    Public Function slog(ByRef function_code As Integer, ByRef status_type As E_STATUS_TYPE, ByRef Status As Integer, Optional ByRef status_context As E_STATUS_CONTEXT = E_STATUS_CONTEXT.SC_GENERAL, Optional ByRef code_context As Integer = -1) As Boolean

        Return debug_log(E_LOG_TYPE.LT_STATUS, function_code, status_type, Status, status_context, code_context)

    End Function
#End Region

#Region "dbelog"
    Public Function dbelog(ByRef function_code As Integer, ByRef status_type As E_STATUS_TYPE, ByRef Status As Integer, Optional ByRef code_context As Integer = -1) As Boolean

        Return elog(function_code, status_type, Status, E_STATUS_CONTEXT.SC_DATABASE, code_context)

    End Function
#End Region

#Region "dbslog"
    Public Function dbslog(ByRef function_code As Integer, ByRef status_type As E_STATUS_TYPE, ByRef Status As Integer, Optional ByRef code_context As Integer = -1) As Boolean

        Return slog(function_code, status_type, Status, E_STATUS_CONTEXT.SC_DATABASE, code_context)

    End Function

    Public Function log(ByVal log_type As E_LOG_TYPE, ByVal function_code As Integer, ByVal status_type As E_STATUS_TYPE, ByVal Status As Integer, Optional ByVal status_context As E_STATUS_CONTEXT = E_STATUS_CONTEXT.SC_GENERAL, Optional ByVal code_context As Integer = -1) As Boolean

        Return debug_log(log_type, function_code, status_type, Status, status_context, code_context)

    End Function
#End Region

#Region "alog"
    Public Function alog(ByVal function_code As Integer, ByVal Status As Integer, Optional ByVal code_context As Integer = -1) As Boolean

        Return debug_log(E_LOG_TYPE.LT_ACTIVITY, function_code, E_STATUS_TYPE.ST_USER, Status, E_STATUS_CONTEXT.SC_GENERAL, code_context)

    End Function

    ''' <summary>
    ''' Appends the record as one line to the file of its log type in LogDir. False when it can't.
    ''' </summary>
    Private Function WriteLogRecord(ByRef record As String) As Boolean

        _lLogIndex += 1
        If Not VerifyLogDir() Then Return False
        Try
            File.AppendAllText(_LogDir & _LogFiles(CInt(ReadRecord(record)(1))), record & vbCrLf)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "build_record"
    Private Function build_record(ByRef lt As Integer, ByRef fc As Integer, ByRef c As Integer, ByRef sc As Integer, ByRef st As Integer, ByRef s As Integer, Optional ByRef error_string As String = "") As String

        ' time, log type, module, function code, code context, status context, status type, status,
        ' error text; tabs and line breaks in the text become spaces to keep the record one line
        Dim szError As String = If(error_string, "").Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        Return String.Join(vbTab, Now.ToString("yyyy-MM-dd HH:mm:ss"), lt, _ModuleCode, fc, c, sc, st, s, szError)

    End Function
#End Region

#Region "ReadRecord"
    ''' <summary>
    ''' The fields of a build_record line, in its order; the error text is the last.
    ''' </summary>
    Private Function ReadRecord(ByRef record As String) As String()

        Return record.Split(New Char() {CChar(vbTab)}, 9)

    End Function
#End Region

#Region "VerifyLogDir"
    ''' <summary>
    ''' Makes the log folder where it is missing. False when there is none and it can't be made.
    ''' </summary>
    Private Function VerifyLogDir() As Boolean

        If String.IsNullOrEmpty(_LogDir) Then Return False
        Try
            Directory.CreateDirectory(_LogDir)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub

#End Region

#Region "GetMercuryCustomerNumber"
    ''' <summary>
    ''' The customer number of the ConfigData record in szProgDir's config.dat; "" when there is none.
    ''' </summary>
    Private Function GetMercuryCustomerNumber(ByRef szProgDir As String) As String

        Dim szFile As String = szProgDir & If(szProgDir.EndsWith("\"), "", "\") & "config.dat"
        Dim nSize As Integer = Marshal.SizeOf(GetType(ConfigData))
        If Not File.Exists(szFile) OrElse New FileInfo(szFile).Length < nSize Then Return ""
        Dim hData As GCHandle = GCHandle.Alloc(File.ReadAllBytes(szFile), GCHandleType.Pinned)
        Try
            Return CType(Marshal.PtrToStructure(hData.AddrOfPinnedObject, GetType(ConfigData)), ConfigData).sCustNumber.Trim
        Finally
            hData.Free()
        End Try

    End Function
#End Region

#Region "debug_log"
    Private Function debug_log(ByVal log_type As E_LOG_TYPE, ByVal function_code As Integer, ByVal status_type As E_STATUS_TYPE, ByVal Status As Integer, Optional ByVal status_context As E_STATUS_CONTEXT = E_STATUS_CONTEXT.SC_GENERAL, Optional ByVal code_context As Integer = -1, Optional ByRef errstring As String = "") As Boolean

        ' verbose or debug mode forces status records to the activity file; -1 takes CodeContext
        If log_type = E_LOG_TYPE.LT_STATUS AndAlso (_bdebug OrElse _VerboseMode) Then log_type = E_LOG_TYPE.LT_ACTIVITY
        If code_context = -1 Then code_context = _CodeContext
        Return WriteLogRecord(build_record(log_type, function_code, code_context, status_context, status_type, Status, errstring))

    End Function
#End Region

#Region "SMTPSendLogs"
    Public Function SMTPSendLogs() As Boolean

        ' Uses method 0.
        Return SMTPSendLogs(0)

    End Function

    ''' <summary>
    ''' Mails the log files of LogDir to MailTo through SMTPServer: method 0 attaches them, any other
    ''' method puts their text in the message. False when there are none or the mail fails.
    ''' </summary>
    Public Function SMTPSendLogs(ByVal method As Integer) As Boolean

        Dim szBody As String = ""
        If String.IsNullOrEmpty(_SMTPServer) OrElse Not CreateLogBuffer(szBody) Then Return False
        Using oMail As New Net.Mail.MailMessage(_MailFrom, _MailTo)
            oMail.Subject = "Logs of " & _szComputerName & " " & _UserName & " " & _CustomerNumber
            If method = 0 Then
                oMail.Body = "Log files of " & _LogDir
                For Each szFile As String In _LogFiles
                    ' each part is named by its file in a Content-ID too
                    If File.Exists(_LogDir & szFile) Then oMail.Attachments.Add(New Net.Mail.Attachment(_LogDir & szFile) With {.ContentId = szFile})
                Next
            Else
                oMail.Body = szBody
            End If
            Try
                Call New Net.Mail.SmtpClient(_SMTPServer, _SMTPPort).Send(oMail)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Using

    End Function

#End Region

#Region "CreateLogBuffer"
    ''' <summary>
    ''' Fills data with the text of each log file in LogDir under its name. False when there is none.
    ''' </summary>
    Private Function CreateLogBuffer(ByRef data As String) As Boolean

        data = ""
        For Each szFile As String In _LogFiles
            If File.Exists(_LogDir & szFile) Then data &= "[" & szFile & "]" & vbCrLf & File.ReadAllText(_LogDir & szFile)
        Next
        Return data.Length > 0

    End Function
#End Region


End Class

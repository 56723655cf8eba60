Imports System.IO
Imports albeVex
Imports albeVex.cRegistry

''' <summary>
''' Settings (cSettings, and GetCustomerNumber) and the registry (cRegistry, in HKCU).
''' </summary>
Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own folder and registry
    ''' key.
    ''' </summary>
    Private ReadOnly m_szDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))).FullName
    ''' <summary>
    ''' The key lives under HKCU and has a unique suffix. Dispose deletes its whole tree.
    ''' </summary>
    Private ReadOnly m_szKey As String = "Software\SettingsTests" & Guid.NewGuid.ToString("N")

    Public Sub New()
        ' windir is process-wide. SettingsReadFromEldefenAndAlaredun expects EldefenINI to be
        ' ELDEFEN.INI in this folder.
        Environment.SetEnvironmentVariable("windir", m_szDir)
        ' The settings object is cached. Disposing it here makes the test's first GetcSettings
        ' read the INI files in the new folder.
        cSettings.GetcSettings.DisposecSettings()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cSettings.GetcSettings.DisposecSettings()
        ' Passing False means no exception is thrown for a test that never created the key.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(m_szKey, False)
    End Sub

    Private Function Reg(ByVal szValue As String, ByVal eType As EReg) As cRegistry
        ' Each call builds a new cRegistry, so every read in the tests goes to the registry
        ' through a fresh object.
        Return New cRegistry With {.ClassKey = EHive.HKEY_CURRENT_USER, .SectionKey = m_szKey, .ValueKey = szValue, .ValueType = eType}
    End Function

    <Fact>
    Public Sub SettingsReadFromEldefenAndAlaredun()
        Dim szIni As String = Path.Combine(m_szDir, "ELDEFEN.INI")
        IniReader.Write(szIni, "Settings", "ClientID", "C-1042")
        IniReader.Write(szIni, "Settings", "LogLevel", "3")
        ' The test expects "1" to read as True and ListeningMode "2" to map to RunManually.
        IniReader.Write(szIni, "Settings", "SharePC", "1")
        IniReader.Write(szIni, "Settings", "ListeningMode", "2")
        IniReader.Write(szIni, "Settings", "DataBase", "sched")
        IniReader.Write(szIni, "Settings", "WinTOTALDir", m_szDir)
        ' ALAREDUN.INI is written into the same folder that WinTOTALDir names, and IconDir is
        ' expected to come from it.
        IniReader.Write(Path.Combine(m_szDir, "ALAREDUN.INI"), "Settings", "IconDir", "icons")

        Dim oSet As cSettings = cSettings.GetcSettings
        Assert.Equal(szIni, cSettings.EldefenINI)
        Assert.Equal("C-1042", GetCustomerNumber())
        Assert.Equal(3, oSet.LogLevel)
        Assert.True(oSet.SharePC)
        Assert.Equal(cSettings.LISTENING_ACTIONS.RunManually, oSet.ListeningAction)
        Assert.Equal("sched", oSet.Database)
        Assert.Equal("icons", oSet.IconDir)
    End Sub

    <Fact>
    Public Sub ValueWrittenAndReadBack()
        Dim oReg As New cRegistry
        oReg(EHive.HKEY_CURRENT_USER, m_szKey, "Port", EReg.REG_SZ, "") = "8080"
        Assert.Equal("8080", oReg(EHive.HKEY_CURRENT_USER, m_szKey, "Port", EReg.REG_SZ, ""))
        ' KeyExists is True once the value has been written.
        Assert.True(oReg.KeyExists)
    End Sub

    <Fact>
    Public Sub EachValueTypeRoundTrips()
        ' REG_EXPAND_SZ is expected to expand the variable on read, turning "a%SETTINGSTESTS%b"
        ' into "axb".
        Environment.SetEnvironmentVariable("SETTINGSTESTS", "x")
        Dim aValues As Object() = {"a%SETTINGSTESTS%b", 1, &H12345678, New Byte() {0, 255, 7}, New String() {"one", "two"}}
        Dim aTypes As EReg() = {EReg.REG_EXPAND_SZ, EReg.REG_DWORD, EReg.REG_DWORD_BIG_ENDIAN, EReg.REG_BINARY, EReg.REG_MULTI_SZ}
        For i As Integer = 0 To aTypes.Length - 1
            ' The values go to V0 to V4, each written with the type at the same index.
            Reg("V" & i, aTypes(i)).Value = aValues(i)
        Next
        Assert.Equal("axb", Reg("V0", EReg.REG_EXPAND_SZ).Value)
        Assert.Equal(1, Reg("V1", EReg.REG_DWORD).Value)
        ' Read back with the same big-endian type, the value is unchanged.
        Assert.Equal(&H12345678, Reg("V2", EReg.REG_DWORD_BIG_ENDIAN).Value)
        ' stored most significant byte first
        Assert.Equal(&H78563412, Reg("V2", EReg.REG_DWORD).Value)
        Assert.Equal(New Byte() {0, 255, 7}, Reg("V3", EReg.REG_BINARY).Value)
        Assert.Equal(New String() {"one", "two"}, Reg("V4", EReg.REG_MULTI_SZ).Value)
    End Sub

    <Fact>
    Public Sub MissingValueGivesDefaultProp()
        Dim oReg As cRegistry = Reg("Gone", EReg.REG_DWORD)
        ' DefaultProp is what Value gives while the value does not exist.
        oReg.DefaultProp = 42
        Assert.False(oReg.KeyExists)
        Assert.Equal(42, oReg.Value)
        oReg.Value = 5
        Assert.Equal(5, oReg.Value)
        ' DeleteValue is True when it removed the value and False once nothing is left, after
        ' which Value falls back to 42 again.
        Assert.True(oReg.DeleteValue())
        Assert.Equal(42, oReg.Value)
        Assert.False(oReg.DeleteValue())
    End Sub

    <Fact>
    Public Sub EnumerateAfterCreateAndDelete()
        Dim oReg As cRegistry = Reg("A", EReg.REG_SZ)
        Dim aszNames() As String = Nothing
        Dim nCount As Integer
        ' Before anything is written, the key does not exist and enumeration returns False.
        Assert.False(oReg.EnumerateSections(aszNames, nCount))
        oReg.Value = "1"
        oReg.ValueKey = "B"
        oReg.Value = "2"
        oReg.SectionKey = m_szKey & "\sub"
        ' CreateKey makes the empty subkey "sub" under the test key.
        Assert.True(oReg.CreateKey())
        oReg.SectionKey = m_szKey
        Assert.True(oReg.EnumerateValues(aszNames, nCount))
        ' The order of enumerated values is not asserted, so the names are sorted first.
        Assert.Equal({"A", "B"}, aszNames.OrderBy(Function(s) s))
        Assert.True(oReg.EnumerateSections(aszNames, nCount))
        Assert.Equal(1, nCount)
        Assert.Equal("sub", aszNames(0))
        ' a key with subkeys stays
        Assert.False(oReg.DeleteKey())
        ' DeleteValueEx takes hive, key and value name explicitly, independent of the object's own
        ' properties.
        oReg.DeleteValueEx(EHive.HKEY_CURRENT_USER, m_szKey, "A")
        oReg.SectionKey = m_szKey & "\sub"
        ' The now-empty subkey can be deleted once; a second delete returns False.
        Assert.True(oReg.DeleteKey())
        Assert.False(oReg.DeleteKey())
        oReg.SectionKey = m_szKey
        oReg.EnumerateSections(aszNames, nCount)
        Assert.Equal(0, nCount)
        oReg.EnumerateValues(aszNames, nCount)
        ' Only B remains, because A was removed by DeleteValueEx.
        Assert.Equal({"B"}, aszNames)
    End Sub

End Class

''' <summary>
''' Every member is Shared and the class keeps no state between calls.
''' </summary>
Public NotInheritable Class IniReader


    'const declarations
    Const MAX_ENTRY As Integer = 32768

#Region " Profile file "
    ' The Win32 profile functions are not to be had, so the file is read and written here, in the
    ' system code page as they do. Sections and keys match without regard to case; where a section
    ' or key is found twice, the first counts.

    ' plain text: the system code page, and UTF-8 without a byte order mark where that is it
    Private Shared ReadOnly m_Encoding As Text.Encoding = If(Text.Encoding.Default.CodePage = 65001, New Text.UTF8Encoding(False), Text.Encoding.Default)

    ' the file's lines, or Nothing where there is no such file
    Private Shared Function LoadLines(ByVal szFileName As String) As List(Of String)
        If Not IO.File.Exists(szFileName) Then Return Nothing
        Return New List(Of String)(IO.File.ReadAllLines(szFileName, m_Encoding))
    End Function

    ' the name in a "[section]" line, or Nothing for any other line
    Private Shared Function SectionName(ByVal szLine As String) As String
        szLine = szLine.Trim
        If Not szLine.StartsWith("[") OrElse szLine.IndexOf("]"c) < 0 Then Return Nothing
        Return szLine.Substring(1, szLine.IndexOf("]"c) - 1).Trim
    End Function

    ' index of the line "[szSection]", or -1
    Private Shared Function FindSection(ByVal lines As List(Of String), ByVal szSection As String) As Integer
        For i As Integer = 0 To lines.Count - 1
            If String.Compare(SectionName(lines(i)), szSection.Trim, True) = 0 Then Return i
        Next i
        Return -1
    End Function

    ' index of the section's line "szKey=value", or -1; nEnd comes back as the index just past the
    ' section's last line that isn't blank
    Private Shared Function FindKey(ByVal lines As List(Of String), ByVal nSection As Integer, ByVal szKey As String, ByRef nEnd As Integer) As Integer
        Dim nKey As Integer = -1
        Dim nPos As Integer
        nEnd = nSection + 1
        For i As Integer = nSection + 1 To lines.Count - 1
            If SectionName(lines(i)) IsNot Nothing Then Exit For
            If lines(i).Trim <> "" Then nEnd = i + 1
            nPos = lines(i).IndexOf("="c)
            If nKey < 0 AndAlso nPos > 0 AndAlso szKey IsNot Nothing AndAlso Not lines(i).TrimStart.StartsWith(";") AndAlso _
                String.Compare(lines(i).Substring(0, nPos).Trim, szKey.Trim, True) = 0 Then nKey = i
        Next i
        Return nKey
    End Function

    ' the value of section/key, or Nothing where the file, section or key is missing
    Private Shared Function GetValue(ByVal szFileName As String, ByVal szSection As String, ByVal szKey As String) As String
        Dim lines As List(Of String) = LoadLines(szFileName)
        If lines Is Nothing Then Return Nothing
        Dim nSection As Integer = FindSection(lines, szSection)
        If nSection < 0 Then Return Nothing
        Dim nKey As Integer = FindKey(lines, nSection, szKey, 0)
        If nKey < 0 Then Return Nothing
        Dim szValue As String = lines(nKey).Substring(lines(nKey).IndexOf("="c) + 1).Trim
        ' one pair of surrounding quotes goes, as with GetPrivateProfileString
        If szValue.Length > 1 AndAlso szValue(0) = szValue(szValue.Length - 1) AndAlso (szValue(0) = """"c OrElse szValue(0) = "'"c) Then
            szValue = szValue.Substring(1, szValue.Length - 2)
        End If
        Return szValue
    End Function
#End Region

    Public Shared Function ReadInteger(ByVal szFileName As String, ByVal section As String, ByVal key As String, ByVal defVal As Integer) As Integer
        Dim nValue As Integer
        Return If(Integer.TryParse(GetValue(szFileName, section, key), nValue), nValue, defVal)
    End Function

  ' make sure when calling this that you can handle a null string list
  ' null means no such ini file
  Public Shared Function ReadAllINIEntries(ByVal szFileName As String, ByVal szSection As String) As String()
    Dim lines As List(Of String) = LoadLines(szFileName)
    Dim nEnd As Integer
    If lines Is Nothing Then Return Nothing
    Dim nSection As Integer = FindSection(lines, szSection)
    If nSection < 0 Then Return New String() {}
    FindKey(lines, nSection, Nothing, nEnd)
    ' the "key=value" lines, comments and blank lines left out
    Return lines.GetRange(nSection + 1, nEnd - nSection - 1).Select(Function(szLine) szLine.Trim) _
        .Where(Function(szLine) szLine.IndexOf("="c) > 0 AndAlso Not szLine.StartsWith(";")).ToArray
  End Function

    Public Shared Function ReadString(ByVal szFileName As String, ByVal szSection As String, ByVal szKey As String, ByVal defVal As String, ByVal SIZE As Integer) As String
        ' at most SIZE characters, the default's too
        Return Left(If(GetValue(szFileName, szSection, szKey), defVal), SIZE)
    End Function

    Public Shared Function ReadString(ByVal szFileName As String, ByVal szSection As String, ByVal szKey As String, ByVal defVal As String) As String
        Return ReadString(szFileName, szSection, szKey, defVal, MAX_ENTRY)
    End Function

    Public Shared Function ReadLong(ByVal szFileName As String, ByVal section As String, ByVal key As String, ByVal defVal As Long) As Long
        Dim nValue As Long
        Return If(Long.TryParse(GetValue(szFileName, section, key), nValue), nValue, defVal)
    End Function

    Public Shared Function ReadBoolean(ByVal szFileName As String, ByVal section As String, ByVal key As String, ByVal defVal As Boolean) As Boolean
        Dim szValue As String = GetValue(szFileName, section, key)
        Dim bValue As Boolean
        Dim nValue As Long
        ' "True"/"False", or a number where any but 0 is True
        If Boolean.TryParse(szValue, bValue) Then Return bValue
        If Long.TryParse(szValue, nValue) Then Return nValue <> 0
        Return defVal
    End Function

  ''' <summary>
  ''' Makes the file, section and key as needed. As with WritePrivateProfileString, a value of
  ''' Nothing removes the key and a key of Nothing removes the section. False when the file can't be
  ''' written or there is nothing to remove.
  ''' </summary>
  Public Shared Function Write(ByVal szFileName As String, ByVal section As String, ByVal key As String, ByVal value As String) As Boolean
    Try
      Dim lines As List(Of String) = LoadLines(szFileName)
      Dim nEnd As Integer
      Dim nSection As Integer = If(lines Is Nothing, -1, FindSection(lines, section))
      If nSection < 0 Then
        If key Is Nothing OrElse value Is Nothing Then Return False
        If lines Is Nothing Then lines = New List(Of String)
        lines.Add("[" & section & "]")
        nSection = lines.Count - 1
      End If
      Dim nKey As Integer = FindKey(lines, nSection, key, nEnd)
      If key Is Nothing Then
        lines.RemoveRange(nSection, nEnd - nSection)
      ElseIf value Is Nothing Then
        If nKey < 0 Then Return False
        lines.RemoveAt(nKey)
      ElseIf nKey < 0 Then
        lines.Insert(nEnd, key & "=" & value)
      Else
        ' the key keeps the name it has in the file
        lines(nKey) = lines(nKey).Substring(0, lines(nKey).IndexOf("="c)).Trim & "=" & value
      End If
      IO.File.WriteAllLines(szFileName, lines, m_Encoding)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ' delete a key!
  Public Shared Function DeleteKey(ByVal szFileName As String, ByVal section As String, ByVal key As String) As Boolean
    Return Write(szFileName, section, key, Nothing)
  End Function

  ' delete section
  Public Shared Function DeleteSection(ByVal szFileName As String, ByVal section As String) As Boolean
    Return Write(szFileName, section, Nothing, Nothing)
  End Function


  ''' <summary>
  ''' The section names in file order; empty where there is no such file.
  ''' An untyped ArrayList: each item comes back as Object and must be converted by the caller.
  ''' </summary>
  Public Shared Function GetSectionNames(ByVal szFileName As String) As Collections.ArrayList
    Dim names As New Collections.ArrayList
    Dim lines As List(Of String) = LoadLines(szFileName)
    If lines IsNot Nothing Then
      For Each szLine As String In lines
        If SectionName(szLine) IsNot Nothing Then names.Add(SectionName(szLine))
      Next
    End If
    Return names
  End Function
End Class

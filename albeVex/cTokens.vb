''' <summary>
''' Not sealed, and not wholly Shared: FillListWithTokens needs an instance.
''' A token that holds TOKEN_DELIM or a quote, or is empty, goes into a list in double quotes, its
''' own quotes doubled (ProtectString), so it comes back whole.
''' </summary>
Public Class CTokens
    ''' <summary>
    ''' TOKEN_DELIM_ASC is the character code of TOKEN_DELIM (44 for a comma). Change both together.
    ''' </summary>
    Const TOKEN_DELIM As Char = ","C
    Const TOKEN_DELIM_ASC As Integer = 44

    Public Shared Sub AppendNextToken(ByRef szList As String, ByVal szItem As String)
        If Len(szList) > 0 Then szList &= TOKEN_DELIM
        szList &= ProtectString(szItem)
    End Sub


  ' the tokens go to aszArray(1) to aszArray(n); returns n
  Public Shared Function FillArrayWithTokens(ByRef aszArray() As String, ByVal szList As String) As Integer
    Dim nTokens As Integer = HowManyTokens(szList)
    ReDim aszArray(nTokens)
    For i As Integer = 1 To nTokens
      aszArray(i) = RemoveNextToken(szList)
    Next i
    Return nTokens
  End Function

  ''' <summary>
  ''' An instance member, unlike the rest. lb is ByRef, so the callee may replace the caller's
  ''' ListBox reference. The list box's items are replaced by the tokens.
  ''' </summary>
  Public Sub FillListWithTokens(ByRef lb As ListBox, ByVal szList As String)
    lb.Items.Clear()
    Do While Len(szList) > 0
      lb.Items.Add(RemoveNextToken(szList))
    Loop
  End Sub

    ' WARNING works for 1-based string lists only, but that is always the case with tokens
    Public Shared Function GetArrayAsTokens(ByRef aszArray() As String, ByVal nElem As Integer) As String
        Dim szList As String = ""
        For i As Integer = 1 To nElem
            AppendNextToken(szList, aszArray(i))
        Next i
        Return szList
    End Function


  Public Shared Function GetListAsTokens(ByRef lb As ListBox) As String
    Dim szList As String = ""
    For Each oItem As Object In lb.Items
      AppendNextToken(szList, lb.GetItemText(oItem))
    Next
    Return szList
  End Function

    'how many tokens does this string contain
    Public Shared Function HowManyTokens(ByRef szList As String) As Integer
        Dim szRest As String = szList
        Do While Len(szRest) > 0
            RemoveNextToken(szRest)
            HowManyTokens += 1
        Loop
    End Function


  Public Shared Sub PrependNextToken(ByRef szList As String, ByRef szItem As String)
    If Len(szList) > 0 Then szList = TOKEN_DELIM & szList
    szList = ProtectString(szItem) & szList
  End Sub

    ' protect a string from token delimiters
    Public Shared Function ProtectString(ByRef szText As String) As String
        If Len(szText) > 0 AndAlso InStr(szText, TOKEN_DELIM) = 0 AndAlso InStr(szText, """") = 0 Then Return szText
        Return """" & Replace(szText, """", """""") & """"
    End Function


    'find NEXT string in token list, remove, and return it
    Public Shared Function RemoveNextToken(ByRef szList As String) As String
        Return RemoveNextTokenDelim(szList, TOKEN_DELIM)
    End Function


    'find NEXT string in token list, remove, and return it; a delimiter within quotes doesn't count
    Public Shared Function RemoveNextTokenDelim(ByRef szList As String, ByRef szDelim As String) As String
        Dim bQuoted As Boolean
        Dim szToken As String = szList
        For i As Integer = 0 To Len(szList) - 1
            If szList(i) = """"c Then bQuoted = Not bQuoted
            If Not bQuoted AndAlso String.CompareOrdinal(szList, i, szDelim, 0, szDelim.Length) = 0 Then
                szToken = szList.Substring(0, i)
                szList = szList.Substring(i + szDelim.Length)
                Return UnProtectString(szToken)
            End If
        Next i
        szList = ""
        Return UnProtectString(szToken)
    End Function

    ' remove protection from a string
    Public Shared Function UnProtectString(ByVal szText As String) As String
        Return UnProtectStringEx(szText, True)
    End Function


  ''' <summary>
  ''' No return type is declared, so this returns Object and callers must convert the result.
  ''' c is one character; returns how often it occurs in s.
  ''' </summary>
  Public Shared Function CountChar(ByRef s As String, ByRef c As String)
    Return Len(s) - Len(Replace(s, c, ""))
  End Function


    ' remove protection from a string: with bRemoveQuotes the surrounding quotes go and doubled
    ' quotes become one; without, the token stays as it stands in the list
    Public Shared Function UnProtectStringEx(ByRef szText As String, Optional ByRef bRemoveQuotes As Boolean = True) As String
        If bRemoveQuotes AndAlso Len(szText) > 1 AndAlso szText.StartsWith("""") AndAlso szText.EndsWith("""") Then
            Return szText.Substring(1, szText.Length - 2).Replace("""""", """")
        End If
        Return szText
    End Function
End Class

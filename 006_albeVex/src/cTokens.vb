''' <summary>
''' Not sealed, and not wholly Shared: FillListWithTokens needs an instance.
''' </summary>
Public Class CTokens
    ''' <summary>
    ''' TOKEN_DELIM_ASC is the character code of TOKEN_DELIM (44 for a comma). Change both together.
    ''' </summary>
    Const TOKEN_DELIM As Char = ","C
    Const TOKEN_DELIM_ASC As Integer = 44

    Public Shared Sub AppendNextToken(ByRef szList As String, ByVal szItem As String)
    End Sub


  Public Shared Function FillArrayWithTokens(ByRef aszArray() As String, ByVal szList As String) As Integer
  End Function

  ''' <summary>
  ''' An instance member, unlike the rest. lb is ByRef, so the callee may replace the caller's
  ''' ListBox reference.
  ''' </summary>
  Public Sub FillListWithTokens(ByRef lb As ListBox, ByVal szList As String)
  End Sub

    ' WARNING works for 1-based string lists only, but that is always the case with tokens
    Public Shared Function GetArrayAsTokens(ByRef aszArray() As String, ByVal nElem As Integer) As String
    End Function


  Public Shared Function GetListAsTokens(ByRef lb As ListBox) As String
  End Function

    'how many tokens does this string contain
    Public Shared Function HowManyTokens(ByRef szList As String) As Integer
    End Function


  Public Shared Sub PrependNextToken(ByRef szList As String, ByRef szItem As String)
  End Sub

    ' protect a string from token delimiters
    Public Shared Function ProtectString(ByRef szText As String) As String
    End Function


    'find NEXT string in token list, remove, and return it
    Public Shared Function RemoveNextToken(ByRef szList As String) As String
    End Function


    'find NEXT string in token list, and return it
    Public Shared Function RemoveNextTokenDelim(ByRef szList As String, ByRef szDelim As String) As String
    End Function

    ' remove protection from a string
    Public Shared Function UnProtectString(ByVal szText As String) As String
    End Function


  ''' <summary>
  ''' No return type is declared, so this returns Object and callers must convert the result.
  ''' </summary>
  Public Shared Function CountChar(ByRef s As String, ByRef c As String)
  End Function


    ' remove protection from a string
    Public Shared Function UnProtectStringEx(ByRef szText As String, Optional ByRef bRemoveQuotes As Boolean = True) As String
    End Function
End Class

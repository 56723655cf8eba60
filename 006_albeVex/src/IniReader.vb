''' <summary>
''' Every member is Shared and the class keeps no state between calls.
''' </summary>
Public NotInheritable Class IniReader


    'const declarations
    Const MAX_ENTRY As Integer = 32768

    Public Shared Function ReadInteger(ByVal szFileName As String, ByVal section As String, ByVal key As String, ByVal defVal As Integer) As Integer
    End Function

  ' make sure when calling this that you can handle a null string list
  ' null means no such ini file
  Public Shared Function ReadAllINIEntries(ByVal szFileName As String, ByVal szSection As String) As String()
  End Function

    Public Shared Function ReadString(ByVal szFileName As String, ByVal szSection As String, ByVal szKey As String, ByVal defVal As String, ByVal SIZE As Integer) As String
    End Function

    Public Shared Function ReadString(ByVal szFileName As String, ByVal szSection As String, ByVal szKey As String, ByVal defVal As String) As String
    End Function

    Public Shared Function ReadLong(ByVal szFileName As String, ByVal section As String, ByVal key As String, ByVal defVal As Long) As Long
    End Function

    Public Shared Function ReadBoolean(ByVal szFileName As String, ByVal section As String, ByVal key As String, ByVal defVal As Boolean) As Boolean
    End Function

  Public Shared Function Write(ByVal szFileName As String, ByVal section As String, ByVal key As String, ByVal value As String) As Boolean
  End Function

  ' delete a key!
  Public Shared Function DeleteKey(ByVal szFileName As String, ByVal section As String, ByVal key As String) As Boolean
  End Function

  ' delete section
  Public Shared Function DeleteSection(ByVal szFileName As String, ByVal section As String) As Boolean
  End Function


  ''' <summary>
  ''' An untyped ArrayList: each item comes back as Object and must be converted by the caller.
  ''' </summary>
  Public Shared Function GetSectionNames(ByVal szFileName As String) As Collections.ArrayList
  End Function
End Class

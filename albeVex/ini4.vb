''' <summary>
''' One INI file, as cScheduling reads the tool and user settings files. It goes through IniReader,
''' so sections, keys and the file's format are IniReader's. SetString writes to the file at once.
''' </summary>
Public Class ini4

    Private m_szFileName As String

    Public Sub New(ByVal szFileName As String)
        m_szFileName = szFileName
    End Sub

    ''' <summary>
    ''' szDefault where the file, section or key is missing.
    ''' </summary>
    Public Function GetString(ByVal szSection As String, ByVal szKey As String, ByVal szDefault As String) As String
        Return IniReader.ReadString(m_szFileName, szSection, szKey, szDefault)
    End Function

    Public Sub SetString(ByVal szSection As String, ByVal szKey As String, ByVal szValue As String)
        IniReader.Write(m_szFileName, szSection, szKey, szValue)
    End Sub

    ''' <summary>
    ''' SetString has already written each value, so there is nothing left to write.
    ''' </summary>
    Public Sub Flush()
    End Sub

End Class

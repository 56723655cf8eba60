' Holds the ProgID and server name that cScheduling.RefreshTools reads from one tool's ini file.
' One of these is stored in _Tools for each file, and FindTool matches tools by comparing their
' ProgID values.
Imports System.Runtime.InteropServices

<ComVisible(False)> _
Friend NotInheritable Class cConfigureObject

    Private m_ServerName As String
    Private m_ProgID As String

    Public Sub New()
    End Sub

    Public Property ServerName() As String
        Get
            Return m_ServerName
        End Get
        Set(ByVal Value As String)
            m_ServerName = Value
        End Set
    End Property

    Public Property ProgID() As String
        Get
            Return m_ProgID
        End Get
        Set(ByVal Value As String)
            m_ProgID = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes no arguments and changes no field. cScheduling.RefreshTools(strFile) calls it on each
    ''' stored object before the tools are unloaded.
    ''' </summary>
    Public Sub Configure()

    End Sub

    Public Sub Configure(ByVal pProgID As String, ByVal pServerName As String)
        m_ProgID = pProgID
        m_ServerName = pServerName
    End Sub

End Class

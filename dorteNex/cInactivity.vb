Imports System.Runtime.InteropServices
Imports valbeVo

''' <summary>
''' Seconds and time since the last keyboard input, mouse input and either, as this program sees
''' them: an application message filter notes each key and mouse message that reaches it.
''' </summary>
<ComVisible(False)> _
Friend NotInheritable Class cInactivity
    Implements IRemoteInactivity, IMessageFilter

    ''' <summary>
    ''' These ranges are the standard Windows keyboard and mouse message ranges. A message in either
    ''' range only stamps the matching time.
    ''' </summary>
    Private Const WM_KEYFIRST As Integer = &H100
    Private Const WM_KEYLAST As Integer = &H109
    Private Const WM_MOUSEFIRST As Integer = &H200
    Private Const WM_MOUSELAST As Integer = &H20E

    ''' <summary>
    ''' Both times start at construction, so before any input the seconds count from when this
    ''' object was made.
    ''' </summary>
    Private m_dtKeyboard As DateTime = Now
    Private m_dtMouse As DateTime = Now

    Public Sub New()
        ' Only messages pumped by the Windows Forms message loop of the creating thread pass
        ' through this filter.
        Application.AddMessageFilter(Me)
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Select Case m.Msg
            Case WM_KEYFIRST To WM_KEYLAST
                m_dtKeyboard = Now
            Case WM_MOUSEFIRST To WM_MOUSELAST
                m_dtMouse = Now
        End Select
        ' Returning False lets every message go on to its window, so the filter only observes.
        Return False
    End Function

    Public Function LastKeyboardActivityTime() As DateTime Implements IRemoteInactivity.LastKeyboardActivityTime
        Return m_dtKeyboard
    End Function

    Public Function LastMouseActivityTime() As DateTime Implements IRemoteInactivity.LastMouseActivityTime
        Return m_dtMouse
    End Function

    Public Function LastActivityTime() As DateTime Implements IRemoteInactivity.LastActivityTime
        ' Returns the later of the two times. On a tie the mouse time is returned, which is the
        ' same value.
        Return If(m_dtKeyboard > m_dtMouse, m_dtKeyboard, m_dtMouse)
    End Function

    Public Function LastKeyboardActivitySeconds() As Integer Implements IRemoteInactivity.LastKeyboardActivitySeconds
        ' CInt rounds the fractional seconds to the nearest even integer on halves, so 2.5 seconds
        ' gives 2 and 3.6 gives 4.
        Return CInt(Now.Subtract(LastKeyboardActivityTime).TotalSeconds)
    End Function

    Public Function LastMouseActivitySeconds() As Integer Implements IRemoteInactivity.LastMouseActivitySeconds
        Return CInt(Now.Subtract(LastMouseActivityTime).TotalSeconds)
    End Function

    Public Function LastActivitySeconds() As Integer Implements IRemoteInactivity.LastActivitySeconds
        Return CInt(Now.Subtract(LastActivityTime).TotalSeconds)
    End Function

End Class

' Gives COM clients control of the shared cScheduling instance. Start loads the tools, ShowTools
' runs the due ones, Refresh reloads them and Shutdown drops them.
Imports System.Runtime.InteropServices

<ComClass("A0CFA0EB-2787-451B-B162-A07F256CF2D2", "9C9BA31B-FA4C-46EB-A446-D608FD340B6D", "E3C77EB6-6D45-4949-8CBC-95EFCCF2D3E8"), _
    ProgId("dorteNex.clsScheduler")> _
Public Class clsScheduler

    Private m_Scheduler As valbeVo.cScheduler

    Public Sub Refresh()
        cScheduling.GetInstance.RefreshTools()
    End Sub

    Public Sub ShowTools()
		' Runs each due tool through RunSchedule, despite the member's name.
		cScheduling.GetInstance.RunSchedule()
    End Sub

    Public Sub Shutdown()
		' Empties both tool lists, so ShowTools runs nothing until Start or Refresh loads the
		' tools again.
		cScheduling.GetInstance.UnloadTools()
    End Sub

    Public Sub Start()
		' If the tools folder is missing, this imports the configured schedule file first.
		cScheduling.GetInstance.LoadTools()
    End Sub

    ''' <summary>
    ''' Reads and writes the inverse of cScheduling.m_bEnabled directly. No other step runs when the value changes.
    ''' </summary>
    Public Property Suspend() As Boolean
        Get
            Return Not cScheduling.GetInstance.m_bEnabled
        End Get
        Set(ByVal Value As Boolean)
            cScheduling.GetInstance.m_bEnabled = Not Value
        End Set
    End Property
End Class

Imports System.IO
Imports albeVex.albeVexVariables

''' <summary>
''' The main window: reads the port, starts the remoting server and the scheduler, lists the loaded
''' tools and keeps the tray icon with About and Exit. Its timer runs the schedule. It opens
''' minimized with -minimized:true and stays hidden while the UI is off.
''' </summary>
Friend Class Form05
    Inherits Form

    Private m_RemotingServer As cRemotingServer
    Private WithEvents m_Scheduling As cScheduling
    Private WithEvents m_tmrSchedule As New Timer With {.Interval = 1000}
    Private m_lvTools As New ListView With {.View = View.Details, .Dock = DockStyle.Fill, .FullRowSelect = True}
    Private m_Tray As New NotifyIcon With {.Text = "Scheduler"}
    Private m_bToolsChanged As Boolean

    Public Sub New()
        Me.Text = "Scheduler"
        Me.ClientSize = New Size(480, 240)
        Me.Icon = CType(New ComponentModel.ComponentResourceManager(GetType(pelrobexTrayAbout)).GetObject("$this.Icon"), Icon)
        m_lvTools.Columns.Add("ProgID", 240)
        m_lvTools.Columns.Add("ServerName", 200)
        Me.Controls.Add(m_lvTools)
        m_Tray.ContextMenuStrip = New ContextMenuStrip
        m_Tray.ContextMenuStrip.Items.Add("About", Nothing, Sub() Call New pelrobexTrayAbout().ShowDialog())
        m_Tray.ContextMenuStrip.Items.Add("Exit", Nothing, Sub() Me.Close())
        m_Tray.Icon = Me.Icon
        m_Tray.Visible = True
        If g_bMinMode Then Me.WindowState = FormWindowState.Minimized

        ReadConfig()
        m_RemotingServer = New cRemotingServer
        ErrHandler.Log("Scheduler started, remoting port " & g_iconfig_port)
        m_Scheduling = cScheduling.GetInstance
        m_Scheduling.LoadTools()
        ListTools()
        m_tmrSchedule.Start()
    End Sub

    ''' <summary>
    ''' The remoting port comes from config.xml beside the program.
    ''' </summary>
    Private Sub ReadConfig()
        Dim xmlConfig As New Xml.XmlDocument
        xmlConfig.Load(Path.Combine(Application.StartupPath, "config.xml"))
        g_iconfig_port = CInt(xmlConfig.SelectSingleNode("/config/port").InnerText)
    End Sub

    Private Sub ListTools()
        m_lvTools.Items.Clear()
        For Each oTool As cConfigureObject In m_Scheduling._Tools
            m_lvTools.Items.Add(New ListViewItem(New String() {oTool.ProgID, oTool.ServerName}))
        Next
    End Sub

    ''' <summary>
    ''' Raised as a refresh starts, on the watcher's thread: the timer fills the list again once
    ''' the refresh is through.
    ''' </summary>
    Private Sub m_Scheduling_NotifyToolsChange() Handles m_Scheduling.NotifyToolsChange
        m_bToolsChanged = True
    End Sub

    Private Sub m_tmrSchedule_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmrSchedule.Tick
        If m_bToolsChanged Then
            m_bToolsChanged = False
            ListTools()
        End If
        m_Scheduling.RunSchedule()
    End Sub

    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        MyBase.SetVisibleCore(value AndAlso g_bUIEnable)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        m_Tray.Visible = False
        ErrHandler.Log("Scheduler stopped")
        MyBase.OnFormClosed(e)
    End Sub

End Class

Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp

''' <summary>
''' The client side of IRemoteScheduler: reaches a running scheduler's SubScheduler over .NET
''' Remoting on the port of its config.xml.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class cScheduler
    Implements IRemoteScheduler

    ''' <summary>
    ''' Shared and set under the type lock, so the TCP client channel is registered once per process
    ''' however many instances are built.
    ''' </summary>
    Private Shared m_bChannel As Boolean
    Private m_Remote As IRemoteScheduler

    Public Sub New(ByVal iPort As Integer)
        SyncLock GetType(cScheduler)
            If Not m_bChannel Then
                ChannelServices.RegisterChannel(New TcpClientChannel, False)
                m_bChannel = True
            End If
        End SyncLock
        m_Remote = CType(Activator.GetObject(GetType(IRemoteScheduler), "tcp://localhost:" & iPort & "/SubScheduler"), IRemoteScheduler)
    End Sub

    ''' <summary>
    ''' Each member forwards to the proxy, so the work runs in the scheduler's process.
    ''' </summary>
    Public Sub Start() Implements IRemoteScheduler.Start
        m_Remote.Start()
    End Sub

    Public Sub Shutdown() Implements IRemoteScheduler.Shutdown
        m_Remote.Shutdown()
    End Sub

    Public Sub ShowTools() Implements IRemoteScheduler.ShowTools
        m_Remote.ShowTools()
    End Sub

    Public Sub Refresh() Implements IRemoteScheduler.Refresh
        m_Remote.Refresh()
    End Sub

End Class

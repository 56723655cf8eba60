Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.ObjRef
Imports albeVex.albeVexVariables


Public Class cRemotingServer


    Dim chan As TcpServerChannel

    '---------------------------------------------------------------------------------------------------------------------
    'Purpose: Start the .NET Remoting Server
    '---------------------------------------------------------------------------------------------------------------------
    Public Sub New()

        ' register a TcpChannel with port specified in config.xml; it takes no call from another
        ' machine, since the channel neither authenticates nor encrypts
        chan = New TcpServerChannel(New Hashtable From {{"port", g_iconfig_port}, {"rejectRemoteRequests", True}}, Nothing)
        ChannelServices.RegisterChannel(chan, False)

        ' register the proxy types with specific URIs
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(subSchedulerProxy), _
                "SubScheduler", WellKnownObjectMode.SingleCall)
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(JobStatusProxy), _
                "JobStatus", WellKnownObjectMode.SingleCall)

    End Sub

End Class

''' <summary>
''' The scheduler as other processes reach it over remoting: each call goes to the shared
''' cScheduling instance, as clsScheduler's do.
''' </summary>
Public Class subSchedulerProxy
    Inherits MarshalByRefObject
    Implements valbeVo.IRemoteScheduler

    Public Sub Refresh() Implements valbeVo.IRemoteScheduler.Refresh
        cScheduling.GetInstance.RefreshTools()
    End Sub

    Public Sub ShowTools() Implements valbeVo.IRemoteScheduler.ShowTools
        cScheduling.GetInstance.RunSchedule()
    End Sub

    Public Sub Shutdown() Implements valbeVo.IRemoteScheduler.Shutdown
        cScheduling.GetInstance.UnloadTools()
    End Sub

    Public Sub Start() Implements valbeVo.IRemoteScheduler.Start
        cScheduling.GetInstance.LoadTools()
    End Sub

End Class

''' <summary>
''' The JobStatus service; nothing calls a member of it yet.
''' </summary>
Public Class JobStatusProxy
    Inherits MarshalByRefObject
End Class

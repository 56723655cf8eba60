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

        ' register a TcpChannel with port specified in config.xml
        ' you can specify other properties on the channel in constructor or later - usually not needed
        chan = New TcpServerChannel(g_iconfig_port)
        ChannelServices.RegisterChannel(chan, False)

        ' register the proxy types with specific URIs
        With RemotingConfiguration
            .RegisterWellKnownServiceType(GetType(subSchedulerProxy), _
                    "SubScheduler", WellKnownObjectMode.SingleCall)
            .RegisterWellKnownServiceType(GetType(JobStatusProxy), _
                    "JobStatus", WellKnownObjectMode.SingleCall)
        End With

    End Sub

End Class

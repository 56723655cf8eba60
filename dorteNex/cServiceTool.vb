' Lets a Windows service run as a gardeTix plugin. The constructor binds a ServiceController to
' the named service, and PluginRun with a context starts that service and reports its status. The
' other interface members have empty bodies, so GetMessage and ProgId give Nothing.
Imports gardeTix
Imports System.ServiceProcess

<System.Runtime.InteropServices.ComVisible(False)> Friend NotInheritable Class cServiceTool
    Implements gardeTix.IPlugin

    Private svcController As ServiceController

    Public Sub New(ByVal pSvcName As String, ByVal pExeName As String, ByVal pAutoStart As Boolean)
        svcController = New ServiceController(pSvcName)
    End Sub

    Public Function GetMessage() As String Implements gardeTix.IPlugin.GetMessage

    End Function

    Public Function GetMessage(ByRef Value As gardeTix.IPluginContext) As String Implements gardeTix.IPlugin.GetMessage

    End Function

    Public Sub PluginConfigure() Implements gardeTix.IPlugin.PluginConfigure

    End Sub

    Public Sub PluginConfigure(ByRef Value As gardeTix.IPluginContext) Implements gardeTix.IPlugin.PluginConfigure

    End Sub

    Public Sub PluginRun() Implements gardeTix.IPlugin.PluginRun

    End Sub

    ''' <summary>
    ''' Starts the service where it is not running and waits, up to 30 seconds, until it runs; the
    ''' context's Result gets the service's status.
    ''' </summary>
    Public Sub PluginRun(ByRef Value As gardeTix.IPluginContext) Implements gardeTix.IPlugin.PluginRun
        ' Start is called only when the service is not running, because starting a running service
        ' throws.
        If svcController.Status <> ServiceControllerStatus.Running Then
            svcController.Start()
            ' WaitForStatus throws a System.ServiceProcess.TimeoutException if Running is not
            ' reached within 30 seconds; that exception, like one from Start, leaves Result unset
            ' and passes to the caller.
            svcController.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
        End If
        ' The status is stored boxed as a ServiceControllerStatus, for example Running.
        Value.Result = svcController.Status
    End Sub

    Public Sub PluginStart() Implements gardeTix.IPlugin.PluginStart

    End Sub

    Public Sub PluginStart(ByRef Value As gardeTix.IPluginContext) Implements gardeTix.IPlugin.PluginStart

    End Sub

    Public Sub PluginStop() Implements gardeTix.IPlugin.PluginStop

    End Sub

    Public Sub PluginStop(ByRef Value As gardeTix.IPluginContext) Implements gardeTix.IPlugin.PluginStop

    End Sub

    Public Sub PluginStopProcess() Implements gardeTix.IPlugin.PluginStopProcess

    End Sub

    Public Sub PluginStopProcess(ByRef Value As gardeTix.IPluginContext) Implements gardeTix.IPlugin.PluginStopProcess

    End Sub

    Public Property ProgId() As String Implements gardeTix.IPlugin.ProgId
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property


End Class

Imports gardeTix
Imports System.Runtime.InteropServices

''' <summary>
''' Plugin shell that is not visible to COM. Unlike CCOMTool, its ProgId setter stores the value it
''' is given.
''' </summary>
<ComVisible(False)> _
Friend NotInheritable Class cPluginTool
    Implements IPlugin

    Private mProgId As String
    Private mToolType As System.Type
    Private mTool As IPlugin
    Private mParms() As Object

    Property ProgId() As String Implements IPlugin.ProgId
        Get
            Return mProgId
        End Get
        Set(ByVal Value As String)
            mProgId = Value
        End Set
    End Property

    ''' <summary>
    ''' No result is assigned, so both GetMessage overloads return Nothing.
    ''' </summary>
    Public Function GetMessage(ByRef Value As IPluginContext) As String Implements IPlugin.GetMessage

    End Function

    Public Function GetMessage() As String Implements IPlugin.GetMessage

    End Function

    Public Sub PluginStart(ByRef Value As IPluginContext) Implements IPlugin.PluginStart

    End Sub

    Public Sub PluginStart() Implements IPlugin.PluginStart

    End Sub

    Public Sub PluginStop(ByRef Value As IPluginContext) Implements IPlugin.PluginStop

    End Sub

    Public Sub PluginStop() Implements IPlugin.PluginStop

    End Sub

    Public Sub PluginRun(ByRef Value As IPluginContext) Implements IPlugin.PluginRun

    End Sub

    Public Sub PluginRun() Implements IPlugin.PluginRun

    End Sub

    Public Sub PluginConfigure(ByRef Value As IPluginContext) Implements IPlugin.PluginConfigure

    End Sub

    Public Sub PluginConfigure() Implements IPlugin.PluginConfigure

    End Sub

    Public Sub PluginStopProcess(ByRef Value As IPluginContext) Implements IPlugin.PluginStopProcess

    End Sub

    Public Sub PluginStopProcess() Implements IPlugin.PluginStopProcess

    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' szProgID is not stored. Set ProgId after construction to give the tool an id.
    ''' </summary>
    Public Sub New(ByVal szProgID As String)
    End Sub

    Public Sub New(ByRef Value As IPluginContext)
    End Sub

    ''' <summary>
    ''' Always reports False, while CCOMTool.InitObject always reports True.
    ''' </summary>
    Private Function InitObject() As Boolean
        Return False
    End Function

End Class

' Wraps a plugin that is created by ProgID and exposes it through IPlugin. Only PluginRun with a
' context does any work: it passes the call on to the wrapped object. Every other member has an
' empty body. The ProgID constructor is the only path that creates that object.
Imports gardeTix
Imports System.Runtime.InteropServices

<ComVisible(False)> _
Friend NotInheritable Class cPluginTool
    Implements IPlugin

    Private mProgId As String
    Private mToolType As System.Type
    ''' <summary>
    ''' Only InitObject sets this, so PluginRun(Value) has an object to call only after the ProgID
    ''' constructor has run.
    ''' </summary>
    Private mTool As IPlugin
    Private mParms() As Object

    ''' <summary>
    ''' The setter only stores the text. It does not recreate mTool, so the wrapped plugin stays the
    ''' one that was created at construction.
    ''' </summary>
    Property ProgId() As String Implements IPlugin.ProgId
        Get
            Return mProgId
        End Get
        Set(ByVal Value As String)
            mProgId = Value
        End Set
    End Property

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

    ''' <summary>
    ''' Passes Value ByRef through the interface, so a context that the plugin replaces reaches the
    ''' caller without reflection.
    ''' </summary>
    Public Sub PluginRun(ByRef Value As IPluginContext) Implements IPlugin.PluginRun
        mTool.PluginRun(Value)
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
    ''' Creates the IPlugin class that szProgID names.
    ''' </summary>
    Public Sub New(ByVal szProgID As String)
        ' This must be set first, because InitObject reads mProgId to choose the class.
        mProgId = szProgID
        InitObject()
    End Sub

    Public Sub New(ByRef Value As IPluginContext)
    End Sub

    ''' <summary>
    ''' Throws where no class fits or the class is no IPlugin.
    ''' </summary>
    Private Function InitObject() As Boolean
        mTool = CType(CreateObject(mProgId), IPlugin)
        ' GetType returns the runtime type of the created object, not the IPlugin interface type.
        mToolType = mTool.GetType()
        Return True
    End Function

End Class

''' <summary>
''' Plugin contract, hidden from COM, that pairs each operation with an overload taking a context
''' and a parameterless one, plus a ProgId property.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Interface IPlugin

    ''' <summary>
    ''' Passed ByRef, so an implementation may replace the caller's context object itself.
    ''' </summary>
    Function GetMessage(ByRef Value As IPluginContext) As String
    Function GetMessage() As String

    Sub PluginStart(ByRef Value As IPluginContext)
    Sub PluginStart()

    Sub PluginStop(ByRef Value As IPluginContext)
    Sub PluginStop()

    Sub PluginRun(ByRef Value As IPluginContext)
    Sub PluginRun()

    Sub PluginConfigure(ByRef Value As IPluginContext)
    Sub PluginConfigure()

    Sub PluginStopProcess(ByRef Value As IPluginContext)
    Sub PluginStopProcess()

    Property ProgId() As String

End Interface

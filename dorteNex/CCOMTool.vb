Imports gardeTix
Imports albeVex
Imports System.Runtime.InteropServices


''' <summary>
''' Create a windows application.
''' </summary>
<ComVisible(False)> _
Friend NotInheritable Class CCOMTool
    Implements IPlugin


#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal szProgID As String)
        _COMProgID = szProgID
        InitObject()
    End Sub

    ''' <summary>
    ''' Takes the context ByRef, as the IPlugin overloads do. This constructor neither reads nor
    ''' replaces it.
    ''' </summary>
    Public Sub New(ByRef Value As gardeTix.IPluginContext)
    End Sub

    ''' <summary>
    ''' Creates the class that _COMProgID names; CreateObject throws where none fits.
    ''' </summary>
    Private Function InitObject() As Boolean
        _COMObject = CreateObject(_COMProgID)
        _COMType = _COMObject.GetType()
		Return True
    End Function
#End Region

	Private _COMProgID As String
	Private _COMType As System.Type
	Private _COMObject As Object
	Private _COMMethodParms() As Object
	Private _eLog As cLog


	''' <summary>
	''' Hands out the held object reference itself, not a copy. Callers share its state with this
	''' wrapper.
	''' </summary>
	Public ReadOnly Property RawTool() As Object
		Get
			Return _COMObject
		End Get
	End Property

    ''' <summary>
    ''' The setter discards its value. The getter returns the ProgID given to the constructor.
    ''' </summary>
    Property ProgId() As String Implements IPlugin.ProgId
        Get
			Return _COMProgID
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    ''' <summary>
    ''' No result is assigned, so both GetMessage overloads return Nothing.
    ''' </summary>
    Public Function GetMessage() As String Implements IPlugin.GetMessage

    End Function

    Public Function GetMessage(ByRef Value As IPluginContext) As String Implements IPlugin.GetMessage

    End Function

    Public Sub PluginStart() Implements IPlugin.PluginStart

    End Sub

    Public Sub PluginStart(ByRef Value As IPluginContext) Implements IPlugin.PluginStart

    End Sub

    Public Sub PluginStop() Implements IPlugin.PluginStop

    End Sub

    Public Sub PluginStop(ByRef Value As IPluginContext) Implements IPlugin.PluginStop

    End Sub

    Public Sub PluginRun() Implements IPlugin.PluginRun

    End Sub

    ''' <summary>
    ''' Calls the object's own PluginRun by name, so it need not implement IPlugin; the context it
    ''' hands back replaces Value.
    ''' </summary>
    Public Sub PluginRun(ByRef Value As IPluginContext) Implements IPlugin.PluginRun
        _COMMethodParms = New Object() {Value}
        _COMType.InvokeMember("PluginRun", Reflection.BindingFlags.InvokeMethod, Nothing, _COMObject, _COMMethodParms)
        Value = CType(_COMMethodParms(0), IPluginContext)
    End Sub

    Public Sub PluginConfigure() Implements IPlugin.PluginConfigure

    End Sub

    Public Sub PluginConfigure(ByRef Value As IPluginContext) Implements IPlugin.PluginConfigure

    End Sub

    Public Sub PluginStopProcess() Implements IPlugin.PluginStopProcess

    End Sub

    Public Sub PluginStopProcess(ByRef Value As IPluginContext) Implements IPlugin.PluginStopProcess

    End Sub

End Class

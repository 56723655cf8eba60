''' <summary>
''' Plugin context holding two string identifiers and an untyped Result.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Interface IPluginContext
    Property MachineID() As String
    Property PassportID() As String
    Property Result() As Object
End Interface

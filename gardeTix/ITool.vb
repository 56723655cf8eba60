''' <summary>
''' Declares the contract that each tool object meets, and hides it from COM. It covers descriptive
''' properties, a next-scheduled time, and Run, Config and Free entry points, in a general form plus
''' per-kind variants for the three ToolTypes kinds. Run and its per-kind variants each come with
''' and without a flag marking a scheduled run.
''' </summary>
<Runtime.InteropServices.ComVisible(False)> _
Public Interface ITool


#Region "Enumerations"
    ''' <summary>
    ''' No member is zero, so a default ToolTypes value matches none.
    ''' </summary>
    Enum ToolTypes
        ActiveX = 1
        Application = 2
        Plugin = 3
    End Enum

    ''' <summary>
    ''' Values are distinct bits, so schedules can be combined with Or.
    ''' </summary>
    Enum ScheduleTypes
        Minutely = 1
        Daily = 2
        Weekly = 4
        ''' <summary>
        ''' For example, Daily Or Weekly gives 6, and all four together give 15.
        ''' </summary>
        Monthly = 8
    End Enum

#End Region


#Region "Properties"

    ReadOnly Property Description() As String
    ReadOnly Property Version() As String
    Property IconIndex() As Integer
    ReadOnly Property Visible() As Boolean

#End Region

#Region "Methods"

    Function GetNextScheduled() As Date
    Function Run(ByVal bScheduleRun As Boolean) As Boolean
    Function Run() As Boolean
    ''' <summary>
    ''' The handle is an IntPtr, so it keeps pointer width in both 32-bit and 64-bit processes.
    ''' </summary>
    Function ShowView(ByVal lHandle As System.IntPtr) As Boolean
    Property ToolFile() As String
    Function LoadTool(ByVal szFile As String) As Boolean
    Function RunApplication() As Boolean
    Function RunApplication(ByVal bScheduleRun As Boolean) As Boolean
    Function ConfigApplication() As Boolean
    Function RunActiveX() As Boolean
    Function RunActiveX(ByVal bScheduleRun As Boolean) As Boolean
    Function RunPlugin() As Boolean
    Function RunPlugin(ByVal bScheduleRun As Boolean) As Boolean
    Function ConfigActiveX() As Boolean
    Function ConfigPlugin() As Boolean
    Sub FreeTool()
    Sub FreeActiveX()
    Sub FreePlugin()
    Sub ShowConfigView(ByVal lHandle As System.IntPtr)
    Sub RegisterFile()
    Function ExpandPath() As String

#End Region

End Interface

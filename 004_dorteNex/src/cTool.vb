Imports ixroRen.zalberixUtils
Imports gardeTix
Imports Microsoft.Win32
Imports System.ComponentModel
Imports dorteNexuler
Imports Microsoft.VisualBasic.FileIO
Imports ixroRen.FileSystem

''' <summary>
''' Hidden from COM and sealed, so outside code reaches it only through the ITool members.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Friend NotInheritable Class cTool
    Implements gardeTix.ITool

    Private _DirectFaxSync As Boolean
    Private _UseConfigView As Integer
    Private _ScheduleMonth As Integer
    Private _ScheduleWeekday As Integer
    Private _ScheduleDay As Integer
    Private _nIconIndex As Integer
    Private _ToolFile As String
    ''' <summary>
    ''' Holds DateTime.MinValue, the default for a DateTime field, until it is assigned.
    ''' </summary>
    Private _LastRunTime As DateTime
    Private _ScheduleInterval As Integer
    Private _ScheduleTime As String
    Private _ScheduleMethod As ScheduleTypes
    Private _ScheduleEnabled As Boolean
    Private _ScheduleWait As Boolean
    Private _ScheduleWindowStyle As Integer
    Private _ScheduleParameters As String
    Private ScheduleKeepInMemory As Boolean
    Private ScheduleNoRun As Boolean
    Private ConfigWait As Boolean
    Private _ConfigWindowStyle As AppWinStyle
    Private ConfigParameters As String
    Private RunWait As Boolean
    Private _RunWindowStyle As AppWinStyle
    Private RunParameters As String
    Private RunOnStartup As Boolean
    ''' <summary>
    ''' This is the only public field. All other state is private and reached through members.
    ''' </summary>
    Public IconPath As String
    Private ProgID As String
    Private Retry As Boolean
    ''' <summary>
    ''' Holds 0 until assigned, and 0 matches no ToolTypes member.
    ''' </summary>
    Private TType As ToolTypes
    Private _Version As String
    Private _Description As String
    Private FilePath As String
    Private _Visible As Boolean
    Private IsWindowsTask As Boolean
    Private WindowsTaskName As String
    Private _baseObject As Object
    Private _svcName As String
    Private _svcPath As String
    Private _svcAutoStart As Boolean
    Private _szWinTOTALDir As String
    Private _szProgramFilesDir As String

    ''' <summary>
    ''' Each member after Never has its own bit (1, 2, 4 ... 32), so a combined value such as Weekly
    ''' Or Monthly = 12 cannot be read as another member. A new kind should take the next free bit,
    ''' 64. Never = 0 is also what an unassigned field of this type holds.
    ''' </summary>
    Public Enum ScheduleTypes As Integer
        Never = 0
        ByInterval = 1
        Daily = 2
        Weekly = 4
        Monthly = 8
        Quarterly = 16
        Annually = 32
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so 0 means no type has been set.
    ''' </summary>
    Public Enum ToolTypes As Integer
        ActiveX = 1
        Application = 2
        Plugin = 3
        Service = 4
    End Enum

    Public ReadOnly Property Visible() As Boolean Implements ITool.Visible
        Get

        End Get
    End Property

    Public ReadOnly Property Version() As String Implements ITool.Version
        Get

        End Get
    End Property

    Public ReadOnly Property Description() As String Implements ITool.Description
        Get

        End Get
    End Property

    Public Property IconIndex() As Integer Implements ITool.IconIndex
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Sub New()

    End Sub

    Public ReadOnly Property ScheduleEnabled() As Boolean
        Get

        End Get
    End Property

    Public Function GetNextScheduled() As Date Implements ITool.GetNextScheduled

    End Function

    ''' <summary>
    ''' The current time is passed in, not read here, so the caller chooses the clock that the check
    ''' runs against.
    ''' </summary>
    Public Function CheckRun(ByVal dtNow As Date) As Boolean

    End Function

    Public Function Run() As Boolean Implements ITool.Run

    End Function

    ''' <summary>
    ''' Both overloads implement ITool.Run. The overload pairs below for RunApplication, RunActiveX
    ''' and RunPlugin follow the same pattern.
    ''' </summary>
    Public Function Run(ByVal bScheduleRun As Boolean) As Boolean Implements ITool.Run

    End Function

    Public Property ToolFile() As String Implements ITool.ToolFile
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Function LoadTool(ByVal szFile As String) As Boolean Implements ITool.LoadTool

    End Function

    ''' <summary>
    ''' Implements ITool.ShowView under another name. Callers holding an ITool call ShowView, and
    ''' callers holding a cTool call Config.
    ''' </summary>
    Public Function Config(ByVal lHandle As System.IntPtr) As Boolean Implements ITool.ShowView

    End Function

    Public Overloads Function RunApplication() As Boolean Implements ITool.RunApplication

    End Function

    Public Overloads Function RunApplication(ByVal bScheduleRun As Boolean) As Boolean Implements ITool.RunApplication

    End Function

    Public Function ConfigApplication() As Boolean Implements ITool.ConfigApplication

    End Function

    Public Overloads Function RunActiveX() As Boolean Implements ITool.RunActiveX

    End Function

    Public Overloads Function RunActiveX(ByVal bScheduleRun As Boolean) As Boolean Implements ITool.RunActiveX

    End Function

    Public Overloads Function RunPlugin() As Boolean Implements ITool.RunPlugin

    End Function

    Public Overloads Function RunPlugin(ByVal bScheduleRun As Boolean) As Boolean Implements ITool.RunPlugin

    End Function

    Public Function ConfigActiveX() As Boolean Implements ITool.ConfigActiveX

    End Function

    Public Function ConfigPlugin() As Boolean Implements ITool.ConfigPlugin

    End Function

    Public Sub FreeTool() Implements ITool.FreeTool

    End Sub

    Public Sub FreeActiveX() Implements ITool.FreeActiveX

    End Sub

    Public Sub FreePlugin() Implements ITool.FreePlugin

    End Sub

    Public Sub ShowConfigView(ByVal lHandle As System.IntPtr) Implements ITool.ShowConfigView

    End Sub

    Public Sub RegisterFile() Implements ITool.RegisterFile

    End Sub

    Private Sub RunWindowsTask(ByVal szTaskName As String)

    End Sub

    Private Sub DeleteWindowsTask(ByVal szTaskName As String)

    End Sub

    Private Function RunAsWindowsTask() As Boolean

    End Function

    Public Function ExpandPath() As String Implements ITool.ExpandPath

    End Function


End Class

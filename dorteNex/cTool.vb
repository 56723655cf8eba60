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
            Return _Visible
        End Get
    End Property

    Public ReadOnly Property Version() As String Implements ITool.Version
        Get
            Return _Version
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements ITool.Description
        Get
            Return _Description
        End Get
    End Property

    Public Property IconIndex() As Integer Implements ITool.IconIndex
        Get
            Return _nIconIndex
        End Get
        Set(ByVal Value As Integer)
            _nIconIndex = Value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public ReadOnly Property ScheduleEnabled() As Boolean
        Get
            Return _ScheduleEnabled
        End Get
    End Property

    ''' <summary>
    ''' The first due time after the last run (or the load): ByInterval every _ScheduleInterval
    ''' minutes; the others at _ScheduleTime, Daily each day, Weekly on _ScheduleWeekday (1 = Sunday,
    ''' as Weekday counts), Monthly on _ScheduleDay (the month's last day where it has fewer),
    ''' Quarterly on that day of every third month counted from _ScheduleMonth, Annually on that day
    ''' of _ScheduleMonth. Never, or a weekday or month that never comes, gives Date.MaxValue.
    ''' </summary>
    Public Function GetNextScheduled() As Date Implements ITool.GetNextScheduled
        Dim tsTime As TimeSpan = CDate(_ScheduleTime).TimeOfDay
        Dim dtNext As Date
        Dim i As Integer

        Select Case _ScheduleMethod
            Case ScheduleTypes.ByInterval
                Return _LastRunTime.AddMinutes(_ScheduleInterval)
            Case ScheduleTypes.Daily, ScheduleTypes.Weekly
                For i = 0 To 7
                    dtNext = _LastRunTime.Date.AddDays(i) + tsTime
                    If dtNext > _LastRunTime AndAlso (_ScheduleMethod = ScheduleTypes.Daily OrElse Weekday(dtNext) = _ScheduleWeekday) Then Return dtNext
                Next i
            Case ScheduleTypes.Monthly, ScheduleTypes.Quarterly, ScheduleTypes.Annually
                For i = 0 To 12
                    dtNext = New Date(_LastRunTime.Year, _LastRunTime.Month, 1).AddMonths(i)
                    If _ScheduleMethod = ScheduleTypes.Monthly OrElse (dtNext.Month - _ScheduleMonth) Mod If(_ScheduleMethod = ScheduleTypes.Quarterly, 3, 12) = 0 Then
                        dtNext = dtNext.AddDays(Math.Min(_ScheduleDay, Date.DaysInMonth(dtNext.Year, dtNext.Month)) - 1) + tsTime
                        If dtNext > _LastRunTime Then Return dtNext
                    End If
                Next i
        End Select
        Return Date.MaxValue
    End Function

    ''' <summary>
    ''' The current time is passed in, not read here, so the caller chooses the clock that the check
    ''' runs against.
    ''' </summary>
    Public Function CheckRun(ByVal dtNow As Date) As Boolean
        Return ScheduleEnabled AndAlso GetNextScheduled() <= dtNow
    End Function

    Public Function Run() As Boolean Implements ITool.Run
        Return Run(False)
    End Function

    ''' <summary>
    ''' Both overloads implement ITool.Run. The overload pairs below for RunApplication, RunActiveX
    ''' and RunPlugin follow the same pattern.
    ''' A scheduled run takes the Schedule settings, any other the Run settings. Each run counts as
    ''' the last, so the next due time moves on even when the tool fails; a failure is logged and
    ''' gives False.
    ''' </summary>
    Public Function Run(ByVal bScheduleRun As Boolean) As Boolean Implements ITool.Run
        ErrHandler.Log("Running tool " & _ToolFile)
        _LastRunTime = Now
        Try
            Select Case TType
                Case ToolTypes.Application
                    Return RunApplication(bScheduleRun)
                Case ToolTypes.ActiveX
                    Return RunActiveX(bScheduleRun)
                Case ToolTypes.Plugin, ToolTypes.Service
                    Return RunPlugin(bScheduleRun)
            End Select
            ErrHandler.Log("Tool " & _ToolFile & " has no tool type", ErrHandler.LogType.Error)
        Catch ex As Exception
            ErrHandler.Log("Tool " & _ToolFile & " failed: " & ex.Message, ErrHandler.LogType.Error)
        End Try
        Return False
    End Function

    Public Property ToolFile() As String Implements ITool.ToolFile
        Get
            Return _ToolFile
        End Get
        Set(ByVal Value As String)
            _ToolFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the tool from the [Service] section of its .ini, each key named after its field:
    ''' TType (a ToolTypes name or number), ProgID, FilePath, Description, Version, Visible,
    ''' IconPath, IconIndex, ScheduleMethod, ScheduleEnabled, ScheduleInterval, ScheduleTime,
    ''' ScheduleWeekday, ScheduleDay, ScheduleMonth, ScheduleParameters, ScheduleWindowStyle (an
    ''' AppWinStyle name or number), ScheduleWait, RunParameters, RunWindowStyle, RunWait,
    ''' svcName, svcPath, svcAutoStart. The load time counts as the last run. A value that does not
    ''' read gives False, logged.
    ''' </summary>
    Public Function LoadTool(ByVal szFile As String) As Boolean Implements ITool.LoadTool
        If Not IO.File.Exists(szFile) Then Return False
        Dim iniTool As New albeVex.ini4(szFile)
        Dim S = Function(szKey As String, szDefault As String) iniTool.GetString(S_SERVICE, szKey, szDefault)

        Try
            _ToolFile = szFile
            TType = CType([Enum].Parse(GetType(ToolTypes), S("TType", "0"), True), ToolTypes)
            ProgID = S(K_PROGID, "")
            FilePath = S("FilePath", "")
            _Description = S("Description", "")
            _Version = S("Version", "")
            _Visible = CBool(S("Visible", "True"))
            IconPath = S("IconPath", "")
            _nIconIndex = CInt(S("IconIndex", "0"))
            _ScheduleMethod = CType([Enum].Parse(GetType(ScheduleTypes), S("ScheduleMethod", "Never"), True), ScheduleTypes)
            _ScheduleEnabled = CBool(S("ScheduleEnabled", "False"))
            _ScheduleInterval = CInt(S("ScheduleInterval", "0"))
            _ScheduleTime = S("ScheduleTime", "00:00")
            _ScheduleWeekday = CInt(S("ScheduleWeekday", "0"))
            _ScheduleDay = CInt(S("ScheduleDay", "1"))
            _ScheduleMonth = CInt(S("ScheduleMonth", "1"))
            _ScheduleParameters = S("ScheduleParameters", "")
            _ScheduleWindowStyle = CInt([Enum].Parse(GetType(AppWinStyle), S("ScheduleWindowStyle", "NormalFocus"), True))
            _ScheduleWait = CBool(S("ScheduleWait", "False"))
            RunParameters = S("RunParameters", "")
            _RunWindowStyle = CType([Enum].Parse(GetType(AppWinStyle), S("RunWindowStyle", "NormalFocus"), True), AppWinStyle)
            RunWait = CBool(S("RunWait", "False"))
            _svcName = S("svcName", "")
            _svcPath = S("svcPath", "")
            _svcAutoStart = CBool(S("svcAutoStart", "False"))
        Catch ex As Exception
            ErrHandler.Log("Tool file " & szFile & " not loaded: " & ex.Message, ErrHandler.LogType.Error)
            Return False
        End Try
        _LastRunTime = Now
        Return True
    End Function

    ''' <summary>
    ''' Implements ITool.ShowView under another name. Callers holding an ITool call ShowView, and
    ''' callers holding a cTool call Config.
    ''' </summary>
    Public Function Config(ByVal lHandle As System.IntPtr) As Boolean Implements ITool.ShowView

    End Function

    Public Overloads Function RunApplication() As Boolean Implements ITool.RunApplication
        Return RunApplication(False)
    End Function

    ''' <summary>
    ''' Starts the program at FilePath with the parameters and window style of the run, and waits
    ''' for it to end where the run's Wait setting says so.
    ''' </summary>
    Public Overloads Function RunApplication(ByVal bScheduleRun As Boolean) As Boolean Implements ITool.RunApplication
        Dim oStart As New ProcessStartInfo(ExpandPath(), If(bScheduleRun, _ScheduleParameters, RunParameters))
        Select Case If(bScheduleRun, CType(_ScheduleWindowStyle, AppWinStyle), _RunWindowStyle)
            Case AppWinStyle.Hide
                oStart.WindowStyle = ProcessWindowStyle.Hidden
            Case AppWinStyle.MinimizedFocus, AppWinStyle.MinimizedNoFocus
                oStart.WindowStyle = ProcessWindowStyle.Minimized
            Case AppWinStyle.MaximizedFocus
                oStart.WindowStyle = ProcessWindowStyle.Maximized
        End Select
        Dim oProcess As Process = Process.Start(oStart)
        If If(bScheduleRun, _ScheduleWait, RunWait) AndAlso oProcess IsNot Nothing Then oProcess.WaitForExit()
        Return True
    End Function

    Public Function ConfigApplication() As Boolean Implements ITool.ConfigApplication

    End Function

    Public Overloads Function RunActiveX() As Boolean Implements ITool.RunActiveX
        Return RunActiveX(False)
    End Function

    ''' <summary>
    ''' Creates the class that ProgID names, from FilePath's assembly (beside the tool file) where
    ''' the tool names one, and calls its PluginRun with this machine's context.
    ''' </summary>
    Public Overloads Function RunActiveX(ByVal bScheduleRun As Boolean) As Boolean Implements ITool.RunActiveX
        Dim oContext As IPluginContext = New ParmContext(Environment.MachineName)
        If FilePath <> "" Then Reflection.Assembly.LoadFrom(IO.Path.Combine(IO.Path.GetDirectoryName(_ToolFile), ExpandPath()))
        Call New CCOMTool(ProgID).PluginRun(oContext)
        Return True
    End Function

    Public Overloads Function RunPlugin() As Boolean Implements ITool.RunPlugin
        Return RunPlugin(False)
    End Function

    ''' <summary>
    ''' As RunActiveX, through cPluginTool; a Service tool starts the service svcName through
    ''' cServiceTool.
    ''' </summary>
    Public Overloads Function RunPlugin(ByVal bScheduleRun As Boolean) As Boolean Implements ITool.RunPlugin
        Dim oContext As IPluginContext = New ParmContext(Environment.MachineName)
        Dim oPlugin As IPlugin
        If TType = ToolTypes.Service Then
            oPlugin = New cServiceTool(_svcName, _svcPath, _svcAutoStart)
        Else
            If FilePath <> "" Then Reflection.Assembly.LoadFrom(IO.Path.Combine(IO.Path.GetDirectoryName(_ToolFile), ExpandPath()))
            oPlugin = New cPluginTool(ProgID)
        End If
        oPlugin.PluginRun(oContext)
        Return True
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

    ''' <summary>
    ''' FilePath with its environment variables, such as %windir%, expanded.
    ''' </summary>
    Public Function ExpandPath() As String Implements ITool.ExpandPath
        Return Environment.ExpandEnvironmentVariables(FilePath)
    End Function


End Class

Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports albeVex.albeVexVariables
Imports dorteNex
Imports gardeTix

''' <summary>
''' cTool's schedule and tool kinds, RunSchedule through clsScheduler with Suspend,
''' and the tool folder watch.
''' </summary>
Public Class ScheduleTests

    ''' <summary>
    ''' The tests refer to this class by "tests.contextplugin" in lower case, so the ProgID lookup
    ''' ignores case.
    ''' </summary>
    <Runtime.InteropServices.ProgId("Tests.ContextPlugin")>
    Public Class ContextPlugin
        Implements IPlugin
        ''' <summary>
        ''' Shared because Run creates its own instance; the test reads the context afterwards.
        ''' </summary>
        Public Shared Received As IPluginContext
        Public Sub PluginRun(ByRef Value As IPluginContext) Implements IPlugin.PluginRun
            ' Only PluginRun with a context records anything; every other member is empty.
            Received = Value
        End Sub
        Public Function GetMessage(ByRef Value As IPluginContext) As String Implements IPlugin.GetMessage
        End Function
        Public Function GetMessage() As String Implements IPlugin.GetMessage
        End Function
        Public Sub PluginStart(ByRef Value As IPluginContext) Implements IPlugin.PluginStart : End Sub
        Public Sub PluginStart() Implements IPlugin.PluginStart : End Sub
        Public Sub PluginStop(ByRef Value As IPluginContext) Implements IPlugin.PluginStop : End Sub
        Public Sub PluginStop() Implements IPlugin.PluginStop : End Sub
        Public Sub PluginRun() Implements IPlugin.PluginRun : End Sub
        Public Sub PluginConfigure(ByRef Value As IPluginContext) Implements IPlugin.PluginConfigure : End Sub
        Public Sub PluginConfigure() Implements IPlugin.PluginConfigure : End Sub
        Public Sub PluginStopProcess(ByRef Value As IPluginContext) Implements IPlugin.PluginStopProcess : End Sub
        Public Sub PluginStopProcess() Implements IPlugin.PluginStopProcess : End Sub
        Public Property ProgId As String Implements IPlugin.ProgId
    End Class

    ''' <summary>
    ''' One folder for all tool files of these tests.
    ''' </summary>
    Private Shared ReadOnly m_szDir As String = Path.Combine(Path.GetTempPath, "sched_" & Guid.NewGuid.ToString("N"))

    Private Shared Function WriteTool(ByVal szDir As String, ByVal ParamArray szKeys() As String) As String
        Directory.CreateDirectory(szDir)
        ' A GUID name gives each call its own tool file under [Service].
        Dim szFile As String = Path.Combine(szDir, Guid.NewGuid.ToString("N") & ".ini")
        File.WriteAllText(szFile, "[Service]" & vbLf & String.Join(vbLf, szKeys) & vbLf)
        Return szFile
    End Function

    Private Shared Function MakeTool(ByVal ParamArray szKeys() As String) As cTool
        Dim oTool As New cTool
        ' LoadTool must succeed for the tool to be used.
        Assert.True(oTool.LoadTool(WriteTool(m_szDir, szKeys)))
        Return oTool
    End Function

    ''' <summary>
    ''' Points the settings file beside the program at szTools while oBody runs.
    ''' </summary>
    Private Shared Sub WithToolsDir(ByVal szTools As String, ByVal oBody As Action)
        ' The old text is kept, or Nothing when there was no settings file, so the file can be
        ' restored or deleted.
        Dim szSettings As String = ScheduleConfig.GetUserFile()
        Dim szOld As String = If(File.Exists(szSettings), File.ReadAllText(szSettings), Nothing)
        File.WriteAllText(szSettings, "[ToolsDir]" & vbLf & "Dir=" & szTools & vbLf)
        Try
            oBody()
        Finally
            ' Unloads first, so the shared instance holds no tool from this test.
            cScheduling.GetInstance.UnloadTools()
            If szOld Is Nothing Then File.Delete(szSettings) Else File.WriteAllText(szSettings, szOld)
        End Try
    End Sub

    <Fact>
    Public Sub EachScheduleKindFallsDueAtItsNextTime()
        ' 2024-01-15 10:00 is a Monday, after the 08:00 ScheduleTime of that day.
        Dim dtLast As New Date(2024, 1, 15, 10, 0, 0) ' a Monday
        ' The private last run time is set by reflection, since a freshly loaded tool has none.
        Dim fLast As FieldInfo = GetType(cTool).GetField("_LastRunTime", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Trace of the cases: ByInterval adds 15 minutes, giving 10:15. Daily is past 08:00 today,
        ' giving the 16th. Weekday 2 is Monday, giving the 22nd. Day 30 of January is still ahead.
        ' Quarterly day 10 has passed on Jan 10, giving Apr 10. Annually Feb 30 is clamped to Feb
        ' 29 of leap year 2024.
        For Each oCase In {("ByInterval|ScheduleInterval=15", New Date(2024, 1, 15, 10, 15, 0)),
                           ("Daily", New Date(2024, 1, 16, 8, 0, 0)),
                           ("Weekly|ScheduleWeekday=2", New Date(2024, 1, 22, 8, 0, 0)),
                           ("Monthly|ScheduleDay=30", New Date(2024, 1, 30, 8, 0, 0)),
                           ("Quarterly|ScheduleMonth=1|ScheduleDay=10", New Date(2024, 4, 10, 8, 0, 0)),
                           ("Annually|ScheduleMonth=2|ScheduleDay=30", New Date(2024, 2, 29, 8, 0, 0))}
            ' The keys are joined with "|" and split back into one line each.
            Dim oTool As cTool = MakeTool(("ScheduleEnabled=True|ScheduleTime=08:00|ScheduleMethod=" & oCase.Item1).Split("|"c))
            fLast.SetValue(oTool, dtLast)
            Assert.Equal(oCase.Item2, oTool.GetNextScheduled())
            ' One second early the tool is not due; at the exact time it is.
            Assert.False(oTool.CheckRun(oCase.Item2.AddSeconds(-1)), oCase.Item1)
            Assert.True(oTool.CheckRun(oCase.Item2))
        Next
        ' Never, and a disabled tool, are never due; a kind that does not read loads no tool
        Assert.False(New cTool().LoadTool(WriteTool(m_szDir, "ScheduleMethod=Hourly")))
        Assert.Equal(Date.MaxValue, MakeTool("ScheduleEnabled=True", "ScheduleMethod=Never").GetNextScheduled())
        ' Without ScheduleEnabled the tool is not due even a day later.
        Assert.False(MakeTool("ScheduleMethod=ByInterval", "ScheduleInterval=1").CheckRun(Now.AddDays(1)))
    End Sub

    <Fact>
    Public Sub SchedulerRunsDueApplicationOncePerDueTimeAndNotWhileSuspended()
        Dim szOut As String = Path.Combine(m_szDir, "out.txt")
        Dim szTools As String = Path.Combine(m_szDir, "run")
        ' The shell appends one "x" per run. ScheduleWait=True lets the file be read right after
        ' ShowTools, and the time is set two seconds ahead, to the second.
        WriteTool(szTools, "TType=Application", "FilePath=/bin/sh", "ScheduleParameters=-c ""echo x >> " & szOut & """",
                  "ScheduleWait=True", "ScheduleEnabled=True", "ScheduleMethod=Daily", "ScheduleTime=" & Now.AddSeconds(2).ToString("HH:mm:ss"))
        WithToolsDir(szTools, Sub()
                                  Dim oScheduler As New clsScheduler
                                  oScheduler.Start()
                                  ' Suspending clears m_bEnabled on the shared scheduling
                                  ' instance.
                                  oScheduler.Suspend = True
                                  Assert.False(cScheduling.GetInstance.m_bEnabled)
                                  ' The due time passes while suspended, so ShowTools runs
                                  ' nothing.
                                  Thread.Sleep(2500)
                                  oScheduler.ShowTools()
                                  Assert.False(File.Exists(szOut))
                                  oScheduler.Suspend = False
                                  ' After resuming, the missed run happens once; the second
                                  ' ShowTools must not repeat it, leaving one line.
                                  oScheduler.ShowTools()
                                  oScheduler.ShowTools()
                                  Assert.Equal({"x"}, File.ReadAllLines(szOut))
                              End Sub)
    End Sub

    <Fact>
    Public Sub PluginAndActiveXToolsRunWithTheirContext()
        For Each szType In {"Plugin", "ActiveX"}
            ContextPlugin.Received = Nothing
            ' Both kinds create the plugin from its ProgID and hand it a context whose MachineID
            ' is this machine's name.
            Assert.True(MakeTool("TType=" & szType, "ProgID=tests.contextplugin").Run())
            Assert.Equal(Environment.MachineName, ContextPlugin.Received.MachineID)
        Next
        ' An unknown ProgID or service makes Run return False.
        Assert.False(MakeTool("TType=Plugin", "ProgID=No.Such.Plugin").Run())
        Assert.False(MakeTool("TType=Service", "svcName=NoSuchService").Run())
    End Sub

    <Fact>
    Public Sub EachEditOfAToolFileRefreshesTheTools()
        Dim szTools As String = Path.Combine(m_szDir, "watch")
        Dim szFile As String = WriteTool(szTools, "ProgID=a")
        Dim msLog As New MemoryStream
        ' AutoFlush puts each log line in the memory stream at once.
        g_swLog = New StreamWriter(msLog) With {.AutoFlush = True}
        g_bLoggingEnable = True
        WithToolsDir(szTools, Sub()
                                  Dim oScheduling As cScheduling = cScheduling.GetInstance
                                  oScheduling.LoadTools()
                                  For Each szId In {"b", "c"}
                                      File.WriteAllText(szFile, "[Service]" & vbLf & "ProgID=" & szId & vbLf)
                                      Dim dtEnd As Date = Now.AddSeconds(10)
                                      ' Polls up to 10 seconds for the watcher to reload the
                                      ' edited file.
                                      Do Until oScheduling._Tools.Cast(Of cConfigureObject).Any(Function(t) t.ProgID = szId) OrElse Now > dtEnd
                                          Thread.Sleep(100)
                                      Loop
                                      ' _Tools is 1-based: the only tool sits at index 1.
                                      Assert.Equal(szId, CType(oScheduling._Tools(1), cConfigureObject).ProgID)
                                  Next
                              End Sub)
        g_bLoggingEnable = False
        Dim szLog As String = Text.Encoding.UTF8.GetString(msLog.ToArray)
        ' More than two pieces means "Watch file changed" was logged at least twice, once per
        ' edit.
        Assert.True(szLog.Split({"Watch file changed"}, StringSplitOptions.None).Length > 2, szLog)
    End Sub

End Class

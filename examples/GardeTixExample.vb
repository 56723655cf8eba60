Imports System.IO
Imports System.Runtime.InteropServices
Imports gardeTix

''' <summary>
''' A small gardeTix plug-in: a tool .ini names it by its ProgID, and the scheduler runs it when due.
''' </summary>
<ProgId("examples.HelloPlugin")>
Public Class HelloPlugin
    Implements IPlugin

    Public Shared Runs As Integer

    Public Sub PluginRun(ByRef Value As IPluginContext) Implements IPlugin.PluginRun
        Runs += 1
        Value.Result = "Hello from the plug-in, run " & Runs & " on " & Value.MachineID
        Console.WriteLine(Now.ToString("HH:mm:ss") & " " & CStr(Value.Result))
    End Sub

    Public Function GetMessage(ByRef Value As IPluginContext) As String Implements IPlugin.GetMessage
        Return "Hello"
    End Function
    Public Function GetMessage() As String Implements IPlugin.GetMessage
        Return "Hello"
    End Function
    Public Sub PluginRun() Implements IPlugin.PluginRun : End Sub
    Public Sub PluginStart(ByRef Value As IPluginContext) Implements IPlugin.PluginStart : End Sub
    Public Sub PluginStart() Implements IPlugin.PluginStart : End Sub
    Public Sub PluginStop(ByRef Value As IPluginContext) Implements IPlugin.PluginStop : End Sub
    Public Sub PluginStop() Implements IPlugin.PluginStop : End Sub
    Public Sub PluginConfigure(ByRef Value As IPluginContext) Implements IPlugin.PluginConfigure : End Sub
    Public Sub PluginConfigure() Implements IPlugin.PluginConfigure : End Sub
    Public Sub PluginStopProcess(ByRef Value As IPluginContext) Implements IPlugin.PluginStopProcess : End Sub
    Public Sub PluginStopProcess() Implements IPlugin.PluginStopProcess : End Sub
    Public Property ProgId As String = "examples.HelloPlugin" Implements IPlugin.ProgId
End Class

Module GardeTixExample

    ''' <summary>
    ''' Writes a tool .ini naming HelloPlugin, due every minute, into a temp tools folder, points the
    ''' scheduler's settings at it and runs the schedule each second, as the main window's timer
    ''' does, until the plug-in has run (at most 70 seconds).
    ''' </summary>
    Public Sub Run()
        Dim szTools As String = Path.Combine(Path.GetTempPath, "gardetix_tools")
        Directory.CreateDirectory(szTools)
        File.WriteAllText(Path.Combine(szTools, "examples.HelloPlugin.ini"), "[Service]" & vbLf & "ProgID=examples.HelloPlugin" & vbLf &
                          "TType=Plugin" & vbLf & "ScheduleMethod=ByInterval" & vbLf & "ScheduleInterval=1" & vbLf & "ScheduleEnabled=True" & vbLf)
        File.WriteAllText(Path.Combine(Application.StartupPath, "settings.ini"), "[ToolsDir]" & vbLf & "Dir=" & szTools & vbLf)

        Dim oScheduler As New dorteNex.clsScheduler
        oScheduler.Start()
        Console.WriteLine(Now.ToString("HH:mm:ss") & " tools loaded from " & szTools & "; the plug-in falls due in a minute")
        For i As Integer = 1 To 70
            oScheduler.ShowTools()
            If HelloPlugin.Runs > 0 Then Exit For
            Threading.Thread.Sleep(1000)
        Next
        oScheduler.Shutdown()
        If HelloPlugin.Runs = 0 Then Console.WriteLine("the plug-in did not run")
    End Sub

End Module

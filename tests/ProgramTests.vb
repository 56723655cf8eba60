Imports System.IO
Imports dorteNex

''' <summary>
''' The scheduler program through its own classes.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' The program's build folder, used as the copy source and as the base of the second AppDomain.
    ''' </summary>
    Private Shared ReadOnly m_szApp As String = Path.GetDirectoryName(GetType(cScheduling).Assembly.Location)

    ''' <summary>
    ''' Pumps messages while it polls so timers and Invoke calls on this thread keep running. The
    ''' final check means a condition met right at the deadline still counts.
    ''' </summary>
    Friend Shared Function WaitFor(ByVal fnDone As Func(Of Boolean), Optional ByVal nMs As Integer = 15000) As Boolean
        Dim dtEnd As Date = Now.AddMilliseconds(nMs)
        Do Until fnDone() OrElse Now > dtEnd
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return fnDone()
    End Function

    Private Shared Function NewToolsDir() As String
        ' Two tool files with different ProgIDs, so the log shows two tools created.
        Dim szDir As String = Path.Combine(Path.GetTempPath, "tools_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(szDir)
        File.WriteAllText(Path.Combine(szDir, "a.ini"), "[Service]" & vbLf & "ProgID=tool.A" & vbLf & "ServerName=alpha" & vbLf)
        File.WriteAllText(Path.Combine(szDir, "b.ini"), "[Service]" & vbLf & "ProgID=tool.B" & vbLf & "ServerName=beta" & vbLf)
        Return szDir
    End Function

    ''' <summary>
    ''' The program starts, logs and loads both tools; a second process refreshes and
    ''' shuts it down over remoting.
    ''' </summary>
    <Fact>
    Public Sub ProgramStartsAndIsRemoteControlled()
        ' The program is copied to a private folder so its settings.ini and config.xml do not
        ' touch the build output. The port lies between 20000 and 28999.
        Dim szProg As String = Path.Combine(Path.GetTempPath, "prog_" & Guid.NewGuid.ToString("N"))
        Dim iPort As Integer = 20000 + New Random().Next(9000)
        Directory.CreateDirectory(szProg)
        For Each szFile As String In Directory.GetFiles(m_szApp)
            File.Copy(szFile, Path.Combine(szProg, Path.GetFileName(szFile)))
        Next
        File.WriteAllText(Path.Combine(szProg, "settings.ini"), "[ToolsDir]" & vbLf & "Dir=" & NewToolsDir() & vbLf)
        File.WriteAllText(Path.Combine(szProg, "config.xml"), "<config><port>" & iPort & "</port></config>")
        Dim szLog As String = Path.Combine(szProg, "pelrobexScheduler.log")
        ' FileShare.ReadWrite lets the log be read while the program holds it open; before the log
        ' exists, "" is returned.
        Dim fnLog As Func(Of String) = Function() If(File.Exists(szLog), New StreamReader(New FileStream(szLog, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)).ReadToEnd, "")

        ' The program runs under mono with UI and logging switches. Standard error is redirected
        ' so an early exit can be reported.
        Using prc As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(szProg, "dorteNex.exe") & """ -ui:true -logging") With {.UseShellExecute = False, .RedirectStandardError = True})
            Try
                ' b.ini's line marks both tools loaded. On failure the message carries the log
                ' and, if the process has ended, its error output.
                Assert.True(WaitFor(Function() fnLog().Contains("b.ini), creating tool")), fnLog() & If(prc.HasExited, prc.StandardError.ReadToEnd, ""))
                Assert.Contains("Scheduler started", fnLog())
                Assert.Contains("a.ini), creating tool", fnLog())

                ' only this machine's processes reach it, not the network
                Dim oAddress As Net.IPAddress = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces.SelectMany(Function(n) n.GetIPProperties.UnicastAddresses).
                    Select(Function(u) u.Address).First(Function(a) a.AddressFamily = Net.Sockets.AddressFamily.InterNetwork AndAlso Not Net.IPAddress.IsLoopback(a))
                Assert.Throws(Of Net.Sockets.SocketException)(Sub() Call New Net.Sockets.TcpClient().Connect(oAddress, iPort))
                ' The client reaches the program on the configured port; Refresh and Shutdown each
                ' leave lines in the log.
                Dim oClient As New valbeVo.cScheduler(iPort)
                oClient.Refresh()
                oClient.Shutdown()
                Dim szLog2 As String = fnLog()
                ' (.|\n) is used because "." does not match a newline; "Unloading tools" must be
                ' the last text in the log.
                Assert.Matches("Refreshing tools(.|\n)*creating tool(.|\n)*Refreshing tools(.|\n)*Unloading tools\s*$", szLog2)
            Finally
                ' Kill runs in Finally so a failed assertion leaves no program behind.
                prc.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' With no tools folder the schedule file is imported, the setting saved and its tool
    ''' loaded; FindTool meets a tool file and its ProgID, and misses other names.
    ''' </summary>
    <Fact>
    Public Sub ScheduleImportedWithoutToolsFolderAndToolsFound()
        ' The user settings are saved for restoring in Finally.
        Dim szSettings As String = ScheduleConfig.GetUserFile
        Dim szSaved As String = File.ReadAllText(szSettings)
        Dim szTools As String = Path.Combine(Path.GetTempPath, "missing_" & Guid.NewGuid.ToString("N"))
        ' The schedule file's Dir=tools is pointed at a folder that does not exist yet.
        File.WriteAllText(ScheduleConfig.GetScheduleFile, File.ReadAllText(ScheduleConfig.GetScheduleFile).Replace("Dir=tools", "Dir=" & szTools))
        ' The settings name another missing folder, szTools with "x" appended, so LoadTools has no
        ' tools folder and imports the schedule file.
        File.WriteAllText(szSettings, "[ToolsDir]" & vbLf & "Dir=" & szTools & "x" & vbLf)
        Try
            ' GetInstance gives one shared instance, which is why Finally unloads its tools for
            ' later tests.
            Dim oScheduling As cScheduling = cScheduling.GetInstance
            oScheduling.LoadTools()
            ' The import creates the folder with schedule.ini and schedule.htm and rewrites the
            ' setting to szTools.
            Assert.True(File.Exists(Path.Combine(szTools, "schedule.ini")))
            Assert.True(File.Exists(Path.Combine(szTools, "schedule.htm")))
            Assert.Contains("Dir=" & szTools, File.ReadAllText(szSettings))
            Assert.Equal(1, oScheduling._Tools.Count)

            ' FindTool matches a full file path or a bare name and returns the 1-based index, or
            ' -1 on no match.
            Assert.Equal(1, oScheduling.FindTool(Path.Combine(szTools, "schedule.ini")))
            Assert.Equal(1, oScheduling.FindTool("schedule"))
            Assert.Equal(-1, oScheduling.FindTool("other.ini"))
        Finally
            ' The schedule file and settings are put back even when an assertion fails.
            File.WriteAllText(ScheduleConfig.GetScheduleFile, File.ReadAllText(ScheduleConfig.GetScheduleFile).Replace("Dir=" & szTools, "Dir=tools"))
            File.WriteAllText(szSettings, szSaved)
            cScheduling.GetInstance.UnloadTools()
        End Try
    End Sub

    ''' <summary>
    ''' A missing tool icon falls back to the default icon of App.config.
    ''' </summary>
    <Fact>
    Public Sub ToolIconsLoadWithDefaultFallback()
        ' the default icon is named in the program's own App.config
        Dim adProgram As AppDomain = AppDomain.CreateDomain("program", Nothing, New AppDomainSetup With {.ApplicationBase = m_szApp, .ConfigurationFile = Path.Combine(m_szApp, "dorteNex.exe.config")})
        ' DoCallBack runs LoadMissingIcon inside the domain whose configuration file is the
        ' program's own.
        adProgram.DoCallBack(AddressOf LoadMissingIcon)
        ' The width travels back across the domain boundary through SetData and GetData.
        Assert.Equal(32, adProgram.GetData("width"))
        AppDomain.Unload(adProgram)
    End Sub

    Private Shared Sub LoadMissingIcon()
        ' "icons\missing.ico" names no file, so the width comes from the fallback icon.
        AppDomain.CurrentDomain.SetData("width", cScheduling.GetInstance.LoadAppIcon("icons\missing.ico").Width)
    End Sub

    ''' <summary>
    ''' clsPopup shows a popup from this thread on the popup thread; a click on its text
    ''' runs its command and closes it. The alert stays until acknowledged; the contract shows its
    ''' values.
    ''' </summary>
    <Fact>
    Public Sub PopupAlertAndContract()
        Dim oPopup As New clsPopup
        Dim szMarker As String = Path.Combine(Path.GetTempPath, "popup_" & Guid.NewGuid.ToString("N"))
        ' The script only touches the marker file, which proves the command ran.
        File.WriteAllText(szMarker & ".sh", "#!/bin/sh" & vbLf & "touch " & szMarker & vbLf)
        ' chmod makes the script executable so it can run as a command.
        Process.Start("chmod", "+x " & szMarker & ".sh").WaitForExit()

        ' The returned key is what FormExists checks; the third argument is the command a click on
        ' the text runs.
        Dim szKey As String = oPopup.ShowMessage("Scheduler", "Run the tool", szMarker & ".sh", "")
        Assert.True(oPopup.FormExists(szKey))
        Dim frm As Form = Application.OpenForms.OfType(Of valbeVo.TaskBarNotifier).Last
        ' Invoke is needed because the notifier belongs to the popup thread.
        frm.Invoke(Sub() TrayMessagesTests.ClickLabel(frm, "Run the tool"))
        ' Both the command's marker and the closed popup must appear before the deadline.
        Assert.True(WaitFor(Function() File.Exists(szMarker) AndAlso Not oPopup.FormExists(szKey)))

        ' Only visible forms count, so a closed alert no longer matches.
        Dim fnOpen As Func(Of String, Form) = Function(szTitle) Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = szTitle AndAlso f.Visible)
        oPopup.show_alert("Disk almost full", "Alert")
        Assert.True(WaitFor(Function() fnOpen("Alert") IsNot Nothing))
        oPopup.acknowledge_alert()
        Assert.True(WaitFor(Function() fnOpen("Alert") Is Nothing))

        oPopup.ShowContract(4711, "Gold", #12/31/2027#, "C-42", "alaredun.ini")
        Assert.True(WaitFor(Function() fnOpen("Contract") IsNot Nothing))
        ' Joins the texts of the form's top-level controls only.
        Dim szText As String = String.Join(" ", fnOpen("Contract").Controls.Cast(Of Control).Select(Function(c) c.Text))
        Assert.Contains("4711", szText)
        Assert.Contains("C-42", szText)
        Assert.Contains("alaredun.ini", szText)
    End Sub

    ''' <summary>
    ''' The seconds since the last input grow while idle and start again after a key.
    ''' </summary>
    <Fact>
    Public Sub InactivityGrowsAndRestartsOnInput()
        Dim oInactivity As New clsInactivity
        ' After more than 2 seconds idle, each counter reads at least 2.
        Threading.Thread.Sleep(2100)
        Assert.True(oInactivity.LastKeyboardActivitySeconds >= 2)
        Assert.True(oInactivity.LastActivitySeconds >= 2)
        ' The form is placed at screen 100,100 with size 200×200, so 150,150 falls inside it.
        Using frm As New Form With {.StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(100, 100, 200, 200)}, txt As New TextBox
            frm.Controls.Add(txt)
            ' xdotool moves the mouse there, clicks and types "a" once the form is visible.
            AddHandler frm.Shown, Sub() Process.Start("xdotool", "mousemove 150 150 click 1 key a")
            ' The timer ends Application.Run after 800 ms.
            Dim tmr As New Timer With {.Interval = 800, .Enabled = True}
            AddHandler tmr.Tick, Sub() frm.Close()
            Application.Run(frm)
        End Using
        ' The injected click and key reset both counters below 2.
        Assert.True(oInactivity.LastKeyboardActivitySeconds < 2)
        Assert.True(oInactivity.LastMouseActivitySeconds < 2)
    End Sub

    ''' <summary>
    ''' The about box shows the program's icon; Help opens help topic 26.
    ''' </summary>
    <Fact>
    Public Sub AboutBoxHelpOpensTopic26()
        Dim szBin As String = Path.Combine(Path.GetTempPath, "opener_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(szBin)
        ' The fake browser writes its first argument to the file "opened".
        File.WriteAllText(Path.Combine(szBin, "browser"), "#!/bin/sh" & vbLf & "echo ""$1"" > " & szBin & "/opened" & vbLf)
        Process.Start("chmod", "+x " & szBin & "/browser").WaitForExit()
        ' BROWSER points at the fake browser, so the opened help path can be read back.
        Environment.SetEnvironmentVariable("BROWSER", szBin & "/browser")
        Using frm As New pelrobexTrayAbout
            frm.Show()
            Assert.NotNull(frm.Icon)
            Assert.NotNull(frm.PictureBox1.Image)
            ' ColorButton1 is the Help button whose click should open topic 26.
            frm.ColorButton1.PerformClick()
        End Using
        Assert.True(WaitFor(Function() File.Exists(Path.Combine(szBin, "opened"))))
        ' Path.Combine gives the platform's separator, so the check holds on any system.
        Assert.EndsWith(Path.Combine("help", "26.htm"), File.ReadAllText(Path.Combine(szBin, "opened")).Trim)
    End Sub

End Class

Imports albeVex.albeVexVariables

Module modMain
    Public Const TOKEN_LOW As Integer = 1
    Public Const TOKEN_MEDIUM As Integer = 2
    Public Const TOKEN_HIGH As Integer = 3
    Private Const S_OPTIONS As String = "Options"

    Public Declare Ansi Function GetProcessIntegrityLevel Lib "ala32.dll" () As Integer
    Public Declare Ansi Function IsVista Lib "ala32.dll" () As Integer

    '--------------------------------------------------------------------------------------------------
    'Startup code for application
    '-------------------------------------------------------------------------------------------------
    <STAThread()> _
    Sub Main()
        Dim bCmd As Boolean
        g_iConsoleMode = gc_InScheduler
        'Note: the "check" for slog file is done on the parent process, i.e. in remoteClientEvents, because that's
        '      where the target approach ensures that ALL sl runs are accounted for

        'Patch for the ui level chk...
        g_bIsOSVista = CBool(IsVista())
        g_iProcIntegrity = GetProcessIntegrityLevel()


        g_swLog = New IO.StreamWriter(Application.StartupPath & "\pelrobexScheduler.log")
        g_swLog.AutoFlush = True

        If g_Version <> My.Application.Info.Version.ToString Then
            g_getFileLogInfoListsCache = True
            g_getFileLogInfoStatusCache = True
            g_Version = My.Application.Info.Version.ToString
        End If


        '------------------------------------------------------------------------------------
        'Check for any parameters and set various levels
        'Example: /s -localconfig -consolemode -noapp -logging
        '------------------------------------------------------------------------------------
        g_iTrayOptionsIndex = 5
        g_iNoAppOptionsIndex = 1
        g_iTileOptionsIndex = 4
        g_iQ2ResOptionsIndex = 1
        g_iFilterOptionsIndex = 1
        g_iTaskFileExtraParamIndex = 1
        g_iTileXRes = 600
        g_iTileYRes = 600

        If Command() <> "" Then
            Dim sParams() As String = Split(LCase(Command()), " ")

            For Each param In sParams
                Select Case param
                    Case "-localconfig"
                        g_bConfigIsOnRemote = False
                    Case "-tray:all"
                        g_iTrayOptionsIndex = 5
                    Case "-tray:error"
                        g_iTrayOptionsIndex = 4
                    Case "-tray:notice"
                        g_iTrayOptionsIndex = 3
                    Case "-tray:warning"
                        g_iTrayOptionsIndex = 2
                    Case "-tray:success"
                        g_iTrayOptionsIndex = 1
                    Case "-logging"
                        g_bCmdLogging = True
                    Case "-noapp"
                        If UCase(Command()).Contains("-TASKFILE") = False Then
                            g_iNoAppOptionsIndex = 0
                        End If
                    Case "-notify:off"
                        g_bCmdNotify = False
                    Case "-x64"
                    Case "-notify:on"
                        g_bCmdNotify = True
                    Case "-consolemode"
                        g_iConsoleMode = gc_InConsole
                    Case "-tile:square"
                        g_iTileOptionsIndex = 0
                    Case "-tile:wide"
                        g_iTileOptionsIndex = 1
                    Case "-tile:half"
                        g_iTileOptionsIndex = 2
                    Case "-tile:quarter"
                        g_iTileOptionsIndex = 3
                    Case "-tile:full"
                        g_iTileOptionsIndex = 4
                    Case "-ui:true"
                        g_bCmdUIEnable = True
                    Case "-ui:false"
                        g_bCmdUIEnable = False
                    Case "-minimized:true"
                        g_bCmdMinMode = True
                    Case "-minimized:false"
                        g_bCmdMinMode = False
                    Case "-q2:600x600"
                        g_iQ2ResOptionsIndex = 1
                    Case "-q2:800x600"
                        g_iQ2ResOptionsIndex = 2
                    Case "-q2:1024x768"
                        g_iQ2ResOptionsIndex = 3
                    Case "-q2:full"
                        g_iQ2ResOptionsIndex = 0
                    Case "-log:errors"
                        g_iFilterOptionsIndex = 1
                    Case "-log:all"
                        g_iFilterOptionsIndex = 0
                    Case "-taskfile"
                        'Check to see if scheduler is being run from a scheduled task in task
                        'scheduler with relaunch capability.  This option is hidden from the user
                        g_iNoAppOptionsIndex = 0
                        g_bTaskFile = True
                    Case "-localtask"
                    Case "-admin"
                        g_iTaskFileExtraParamIndex = 2
                    Case "-console"
                    Case "-unattended"
                    Case "-setkeepalive"
                    Case "-0"
                        g_iTileXRes = 0
                        g_iTileYRes = 0
                    Case "-1", "-2", "-3", "-4", "-5"
                        If param.Substring(0, 1) = "-" Then
                            g_iTileXRes = CInt(param.Substring(1, param.Length - 1))
                        End If
                    Case "-staring"
                        'Do nothing
                    Case Else
                        If param.StartsWith("-") AndAlso IsNumeric(param.Substring(1)) Then
                            g_bCmdTileXRes = True
                            g_iTileXRes = CInt(param.Substring(1, param.Length - 1))
                        End If
                End Select
                If param = "-taskfile" Then
                    'g_TaskFileGUID set in clientfunctions if not defined already
                    g_ScheduleJobFileName = Command().Substring(Command().IndexOf("-taskfile") + 10, Command().Length - (Command().IndexOf("-taskfile") + 10))
                End If
            Next

            g_bUIEnable = g_bCmdUIEnable
        Else    'Must be completely standalone
            bCmd = True
        End If

        '----------------------------------------------------------------------------------------
        'If OS is Vista and we are not running on the SYSTEM account then launch elevateapp...
        'g_bTaskExists will be TRUE if the task scheduler has a job for this scheduler 
        'g_bStartElevate will be TRUE if the scheduler is being run from the command line but with the TASKFILE
        'option to detect this situation...
        '----------------------------------------------------------------------------------------
        If Not bCmd Then
            If Not (RunElevateApp(g_bTaskExists, g_bStartElevate)) Then Return
        Else
            If Not RunElevateApp() Then Return
        End If

        g_bColorScheme = False

        'Rudimentary, but effective command line parser
        '----------------------------Sort out settings before running app
        If g_bLoad Then
            g_bUIEnable = g_bCmdUIEnable
        ElseIf g_bTaskFile Then
            LoadFileAcls()
            g_bUIEnable = g_bCmdUIEnable
        Else
            g_bMinMode = g_bCmdMinMode
            g_bLoggingEnable = g_bCmdLogging
            g_bNotifyEnable = g_bCmdNotify
            g_bUIEnable = True
        End If

        '---------------------------------Command line
        If bCmd Then
            g_bMinMode = g_bCmdMinMode
            g_bUIEnable = g_bCmdUIEnable
            g_bUIEnable = False
            g_bLoggingEnable = True

        End If

        '----------------------------Now set up app
        If g_bCopy Then
            g_iConsoleMode = gc_InConsole
            g_bNotifyEnable = False
            SaveFileAcls()
        End If


        Application.Run(New Form05)
    End Sub

    Public Function App_Path() As String
        Return Application.StartupPath
    End Function

    ''' <summary>
    ''' Opens the program's help at the topic given.
    ''' </summary>
    Public Sub OpenHelpFile(ByVal iTopic As Integer)
        Dim szHelp As String = IO.Path.Combine(GetAppPath(), "help", iTopic & ".htm")
        ' Mono does not open a document by itself: the desktop's opener shows the page there
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", """" & szHelp & """")
        Else
            Process.Start(szHelp)
        End If
    End Sub

    ''' <summary>
    ''' Loads the options kept in the -taskfile file; the command line's give the defaults.
    ''' </summary>
    Public Sub LoadFileAcls()
        Dim iniTask As New albeVex.ini4(g_ScheduleJobFileName)
        g_bMinMode = CBool(iniTask.GetString(S_OPTIONS, "MinMode", CStr(g_bCmdMinMode)))
        g_bLoggingEnable = CBool(iniTask.GetString(S_OPTIONS, "Logging", CStr(g_bCmdLogging)))
        g_bNotifyEnable = CBool(iniTask.GetString(S_OPTIONS, "Notify", CStr(g_bCmdNotify)))
        g_iTrayOptionsIndex = CInt(iniTask.GetString(S_OPTIONS, "Tray", CStr(g_iTrayOptionsIndex)))
    End Sub

    ''' <summary>
    ''' Writes the options to the -taskfile file.
    ''' </summary>
    Public Sub SaveFileAcls()
        Dim iniTask As New albeVex.ini4(g_ScheduleJobFileName)
        iniTask.SetString(S_OPTIONS, "MinMode", CStr(g_bMinMode))
        iniTask.SetString(S_OPTIONS, "Logging", CStr(g_bLoggingEnable))
        iniTask.SetString(S_OPTIONS, "Notify", CStr(g_bNotifyEnable))
        iniTask.SetString(S_OPTIONS, "Tray", CStr(g_iTrayOptionsIndex))
        iniTask.Flush()
    End Sub

    Public Function TaskExists() As Boolean
        Return g_bTaskExists
    End Function

    Public Function RunElevateApp(Optional ByVal bTaskExists As Boolean = False, Optional ByVal bRunTask As Boolean = False) As Boolean
        Return True
    End Function
End Module

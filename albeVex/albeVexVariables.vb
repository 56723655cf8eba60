''' <summary>
''' The program-wide settings and state that the scheduler program sets from its command line and
''' reads while it runs.
''' </summary>
Public Module albeVexVariables

#Region "Console modes"
    Public Const gc_InScheduler As Integer = 0
    Public Const gc_InConsole As Integer = 1
#End Region

#Region "Globals"
    Public g_iConsoleMode As Integer
    Public g_bIsOSVista As Boolean
    Public g_iProcIntegrity As Integer
    ''' <summary>
    ''' The program's log, pelrobexScheduler.log, opened at the start.
    ''' </summary>
    Public g_swLog As IO.StreamWriter
    Public g_Version As String
    Public g_getFileLogInfoListsCache As Boolean
    Public g_getFileLogInfoStatusCache As Boolean

    Public g_iTrayOptionsIndex As Integer
    Public g_iNoAppOptionsIndex As Integer
    Public g_iTileOptionsIndex As Integer
    Public g_iQ2ResOptionsIndex As Integer
    Public g_iFilterOptionsIndex As Integer
    Public g_iTaskFileExtraParamIndex As Integer
    Public g_iTileXRes As Integer
    Public g_iTileYRes As Integer
    Public g_bCmdTileXRes As Boolean

    Public g_bConfigIsOnRemote As Boolean = True
    Public g_bCmdLogging As Boolean
    Public g_bCmdNotify As Boolean = True
    Public g_bCmdUIEnable As Boolean = True
    Public g_bCmdMinMode As Boolean
    Public g_bTaskFile As Boolean
    Public g_ScheduleJobFileName As String = ""
    Public g_bTaskExists As Boolean
    Public g_bStartElevate As Boolean
    Public g_bColorScheme As Boolean
    Public g_bLoad As Boolean
    Public g_bCopy As Boolean

    Public g_bUIEnable As Boolean = True
    Public g_bMinMode As Boolean
    Public g_bLoggingEnable As Boolean
    Public g_bNotifyEnable As Boolean = True

    ''' <summary>
    ''' The remoting port, read from config.xml beside the program.
    ''' </summary>
    Public g_iconfig_port As Integer
#End Region

End Module

Option Strict Off
Option Explicit On

Imports System
Imports System.Collections
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Configuration
Imports System.IO
Imports System.ServiceProcess
Imports System.Drawing
Imports albeVex

''' <summary>
''' Scheduler state for the process, reached only through GetInstance. The private constructor stops
''' other code from creating a second copy.
''' </summary>
<ComVisible(False)> _
Public NotInheritable Class cScheduling

#Region "Constructor"
    'Protect constructor
    Private Sub New()
    End Sub

#End Region

    ''' <summary>
    ''' A 1-based VB Collection of cConfigureObject. It stays Nothing until the first UnloadTools,
    ''' and RefreshTools() runs UnloadTools before it reads the collection.
    ''' </summary>
    Public _Tools As Collection
    ''' <summary>
    ''' The tools that RunSchedule runs, one cTool per tool file beside its entry in _Tools.
    ''' </summary>
    Private m_RunTools As New List(Of cTool)
    Public m_ImageList As ImageList

    ''' <summary>
    ''' Handlers bound with Handles receive events only once EnableRaisingEvents is True on this
    ''' watcher.
    ''' </summary>
    Private WithEvents m_ToolWatch As FileSystemWatcher
    Private m_ToolWatchChanged As Boolean

    ' scheduler vars
    Private Const MAX_PATH As Integer = 512
    Private m_szToolsDir As String
    Private m_szIconsDir As String
	''' <summary>
	''' False while clsScheduler.Suspend is True: RunSchedule runs no tool.
	''' </summary>
	Public m_bEnabled As Boolean = True
    Private Shared m_Scheduling As cScheduling
	Private _eLog As cLog

    ''' <summary>
    ''' Raised at the start of RefreshTools(), before the unload, so handlers still see the old
    ''' _Tools.
    ''' </summary>
    Public Event NotifyToolsChange()


    ''' <summary>
    ''' Return an instance of this object
    ''' </summary>
    Public Shared Function GetInstance() As cScheduling
        ' The first call builds the instance and loads the image list. Later calls return the same
        ' object.
        If (m_Scheduling Is Nothing) Then
            m_Scheduling = New cScheduling()
            m_Scheduling.LoadImages()
        End If
        Return m_Scheduling
    End Function

    ''' <summary>
    ''' Loads the configuration from the .ini file
    ''' </summary>
    Public Sub LoadTools()
        ' try and load the tools
        If Not RefreshTools() Then
            ' couldn't find the work directory, so we need to use the schedule config
            ErrHandler.Log("Couldn't find tools directory for scheduler. Running Config")
            ' RefreshTools() returned False here, so _Tools is empty. A successful import re-reads
            ' the tools from the folder it copied the schedule to.
            If Not InsertToolFile(ScheduleConfig.GetScheduleFile) Then
                ErrHandler.Log("No scheduled services. Cannot start scheduler.", ErrHandler.LogType.Message)
                Return
            End If
            RefreshTools()
        End If
    End Sub

    ''' <summary>
    ''' Imports a scheduling schedule into the tool directory and then
    ''' refresh the tools
    ''' </summary>
    Public Function InsertToolFile(ByVal szFile As String) As Boolean
        ' copy the file to the tool directory specified by the ini file
        ErrHandler.Log("Importing schedule from " & szFile)
        ' An empty name returns False without touching the user settings.
        If szFile <> String.Empty Then
            ' load the schedule from the generic location
            Dim iniScheduleFile As New ini4(szFile)
            m_szToolsDir = iniScheduleFile.GetString(S_TOOLSDIR, K_DIR, GetTempPath)
            ' Paths below are built by plain concatenation. For example, "C:\Tools" becomes
            ' "C:\Tools\", so the copy goes to "C:\Tools\sched.ini" rather than
            ' "C:\Toolssched.ini".
            If Not m_szToolsDir.EndsWith(Path.DirectorySeparatorChar) Then
                m_szToolsDir += Path.DirectorySeparatorChar
            End If

            ' save the tools directory to the user settings for next time
            Dim userSettings As New ini4(GetUserFile)
            ' Saved before any copying, so the user file already points at the new directory even
            ' if a copy below throws. RefreshTools() reads this key next time.
            userSettings.SetString(S_TOOLSDIR, K_DIR, m_szToolsDir)
            userSettings.Flush()


            ' do we have a different user config file than config file?
            If szFile <> GetUserFile() Then
                ' When szFile is the user file itself, nothing is copied, and the function returns
                ' False even though the setting was written.
                ErrHandler.Log("Copying Tool Files...")
                ' copy the file to the tools directory
                If Not Directory.Exists(m_szToolsDir) Then
                    Directory.CreateDirectory(m_szToolsDir)
                End If
                ' The copy goes through text streams. StreamWriter writes UTF-8 by default, so the
                ' result can differ byte for byte from the source. Append is False, so an existing
                ' file of the same name is overwritten.
                Using sr As StreamReader = New StreamReader(szFile), sw As StreamWriter = New StreamWriter(m_szToolsDir & _
														Path.GetFileName(szFile), False)
                    sw.Write(sr.ReadToEnd)
                End Using

                ' now look for the default page, if we have one, sync that file
                ' as well
                Dim szDoc As String = iniScheduleFile.GetString(S_SERVICE, K_DEFAULTPAGE, "")
                ' DefaultPage is resolved relative to the schedule file's folder and copied under
                ' the same name into the tools folder.
                If (szDoc <> "") Then
                    ' no need to get all fancy here since this is an ini
                    ' and it's only one value
                    Using sr As StreamReader = New StreamReader(Path.GetDirectoryName(szFile) & "\" & szDoc), sw As StreamWriter = New StreamWriter(m_szToolsDir & szDoc, False)
                        sw.Write(sr.ReadToEnd)
                    End Using
                End If

                ' the schedule should now be in place
                Return True
            End If
            Return False
        End If
        Return False
    End Function

	''' <summary>
	''' The file named does not narrow the refresh. Any watched change re-reads the whole tools
	''' folder.
	''' </summary>
	Public Function RefreshTools(ByVal strFile As String) As Boolean
		Dim i As Integer

		ErrHandler.Log("Refreshing tools")
		' Walks the 1-based collection from the end. Configure() with no arguments changes no
		' tool.
		For i = _Tools.Count To 1 Step -1
			' stop tool will release the COM object from within
			CType(_Tools.Item(i), cConfigureObject).Configure()
		Next i
		UnloadTools()

		' need to start from a brand new folder so
		' we get all the tools
		Return RefreshTools()
	End Function

	''' <summary>
	''' Refresh the tools
	''' </summary>
	''' <remarks>
	''' Re-read the tool list to get updates
	''' </remarks>
	Public Function RefreshTools() As Boolean
		Dim szFiles() As String
		Dim szFile As String
		Dim iniTool As ini4

		ErrHandler.Log("Refreshing tools")
		RaiseEvent NotifyToolsChange()
		UnloadTools()


		' need to look for the ini file for the tools folder
		Dim userConfig As New ini4(ScheduleConfig.GetUserFile)
		' Falls back to the temp path when the user file lacks the key.
		m_szToolsDir = userConfig.GetString(S_TOOLSDIR, K_DIR, GetTempPath)
		If Not m_szToolsDir.EndsWith(Path.DirectorySeparatorChar) Then
			m_szToolsDir += Path.DirectorySeparatorChar
		End If

		' c-103-2008-serversAndPowershell
		' artf25509 - make sure the icon directory has the correct trailing backslash.  Otherwise icons do not show up.
		m_szIconsDir = userConfig.GetString(S_TOOLSDIR, K_ICONS_DIR, GetTempPath)
		' LoadAppIcon concatenates onto this value. Without the slash, "C:\Icons" & "app.ico"
		' would give "C:\Iconsapp.ico".
		If Not m_szIconsDir.EndsWith("\") Then
			m_szIconsDir += "\"
		End If

		' find the ini files in the directory
		ErrHandler.Log("Searching for tools in " & m_szToolsDir)
		' A missing folder returns False with _Tools left empty, and LoadTools then imports the
		' schedule file.
		If Not Directory.Exists(m_szToolsDir) Then
			Return False
		End If

		' need to setup a file watcher on the directory; UnloadTools disposed the last one. It
		' watches before the files are read, so a change made while they are read is not lost.
		m_ToolWatch = New FileSystemWatcher(m_szToolsDir, "*.ini")
		m_ToolWatch.EnableRaisingEvents = True

		' Only top-level *.ini files are read. GetFiles does not guarantee an order, so the
		' indexes FindTool returns can change between refreshes.
		szFiles = Directory.GetFiles(m_szToolsDir, "*.ini")
		For Each szFile In szFiles
			ErrHandler.Log("Found tool file (" & szFile & "), creating tool")
			m_ToolWatchChanged = False
			' add the new tools at a time to support a dynamic collection
			Dim configureObject As New cConfigureObject
			iniTool = New ini4(szFile)
			With configureObject
				' get the load class from the file if it's specified
				.ProgID = iniTool.GetString(S_SERVICE, K_PROGID, "")
				.ServerName = iniTool.GetString(S_SERVICE, K_SERVERNAME, "")
			End With
			' Duplicate ProgIDs are all added; FindTool returns the first match.
			_Tools.Add(configureObject)
			Dim oTool As New cTool
			If oTool.LoadTool(szFile) Then m_RunTools.Add(oTool)
		Next szFile

		Return True
    End Function

    ''' <summary>
    ''' Finds the key and returns it's index
    ''' </summary>
    Public Function FindTool(ByVal szToolFile As String) As Integer
        Dim i As Integer
        Dim szIniVar As String
        Dim szKey As String
        Dim oTool As cConfigureObject

        ErrHandler.Log("Searching for tool id " & szToolFile)

        ' Both sides go through n2i and are compared with =, which is case-sensitive under the
        ' default Option Compare Binary.
        szIniVar = n2i(szToolFile)
        For i = 1 To _Tools.Count
            ' have to cast
            oTool = CType(_Tools(i), cConfigureObject)
            szKey = n2i(oTool.ProgID)

            ErrHandler.Log("Checking " & szKey)

            If szKey = szIniVar Then
                ErrHandler.Log("Found tool " & szIniVar)
                ' The index is 1-based. A miss returns -1, so 0 never comes back.
                Return i
            End If
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' Shutsdown and unloads each DLL
    ''' </summary>
    Public Sub UnloadTools()
        ErrHandler.Log("Unloading tools", ErrHandler.LogType.Message)

		' Disposes the watcher but keeps the reference. Each refresh that finds the folder assigns a
		' new one.
		If Not m_ToolWatch Is Nothing Then
			m_ToolWatch.Dispose()
		End If

		' because they are wrapped in the cDynamicControl logic, from
		' this point down nothing will shutdown
		_Tools = New Collection
		m_RunTools = New List(Of cTool)
    End Sub

    ''' <summary>
    ''' Reschedules the controller: runs each loaded tool that is due, once per due time, unless
    ''' the schedule is suspended.
    ''' </summary>
    Public Sub RunSchedule()
        Dim dtNow As Date = Now
        If Not m_bEnabled Then Return
        ' a copy, since a watched change may reload the tools meanwhile
        For Each oTool As cTool In m_RunTools.ToArray()
            If oTool.CheckRun(dtNow) Then oTool.Run(True)
        Next
    End Sub

#Region "File Functions"

    ''' <summary>
    ''' Loads the icons for this library
    ''' </summary>
    Public Function LoadImages() As Boolean
        ' Builds a fresh ImageList on each call. No result is assigned, so the function returns
        ' False.
        m_ImageList = New ImageList
		SetThemeColors(m_ImageList)
        ' setup the image maps
        ConfigureImageList(m_ImageList)
    End Function

    ''' <summary>
    ''' Loads an Icon from a file.  Puts in the default if this file is missing or does
    ''' not exist at the specified location
    ''' </summary>
    Public Function LoadAppIcon(ByVal strFile As String) As Drawing.Icon
        Dim strDefault As String

		' MAPI_ICON_DIR is removed wherever it occurs and the rest is appended to m_szIconsDir.
		' For example, "tool.ico" becomes "C:\Icons\tool.ico".
		strFile = m_szIconsDir & strFile.Replace(MAPI_ICON_DIR, "")

        ' load the default icon always in case there is an error
        strDefault = GetAppPath() + "\icons\" + System.Configuration.ConfigurationSettings.AppSettings(MAPI_DEFAULT_ICON)

		' Any failure loading strFile falls back to the default icon. If that one fails as well,
		' the exception goes to the caller.
		Try
			' use the resource name as the icon, not the exe name
			Return New Icon(strFile)
		Catch
			Return New Icon(strDefault)
		End Try

	End Function

#End Region

#Region "File Watching"
	''' <summary>
	''' An existing watch file was changed
	''' </summary>
	Private Sub m_ToolWatch_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles m_ToolWatch.Changed
		' Load the affected tool
		ErrHandler.Log("Watch file changed, refresh tools now")
		' Changed can fire several times for one save, and each time causes a full reload, one
		' after the other.
		SyncLock Me
			RefreshTools(e.FullPath)
		End SyncLock
	End Sub

	''' <summary>
	''' A watch file was renamed
	''' </summary>
	Private Sub m_ToolWatch_Renamed(ByVal sender As Object, ByVal e As System.IO.RenamedEventArgs) Handles m_ToolWatch.Renamed
		' A rename triggers no refresh; only this message box is shown.
		System.Windows.Forms.MessageBox.Show("Tool file was renamed, stop reading events")
	End Sub
#End Region

End Class

Imports System.IO
Imports albeVex.albeVexVariables

''' <summary>
''' Where the scheduler finds its files, the section and key names of its .ini files, and the
''' image list set-up that cScheduling uses.
''' </summary>
Module ScheduleConfig

#Region "Sections and keys"
    Public Const S_TOOLSDIR As String = "ToolsDir"
    Public Const K_DIR As String = "Dir"
    Public Const K_ICONS_DIR As String = "IconsDir"
    Public Const S_SERVICE As String = "Service"
    Public Const K_DEFAULTPAGE As String = "DefaultPage"
    Public Const K_PROGID As String = "ProgID"
    Public Const K_SERVERNAME As String = "ServerName"

    ''' <summary>
    ''' A tool's icon path may start with this folder; the icon is then looked up in the icons folder.
    ''' </summary>
    Public Const MAPI_ICON_DIR As String = "icons\"
    ''' <summary>
    ''' The appSettings key of App.config that names the default icon in icons\.
    ''' </summary>
    Public Const MAPI_DEFAULT_ICON As String = "DefaultIcon"
#End Region

#Region "Files"
    ''' <summary>
    ''' The program's folder: where its files ship.
    ''' </summary>
    Public Function GetAppPath() As String
        Return Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
    End Function

    Public Function GetTempPath() As String
        Return Path.GetTempPath()
    End Function

    ''' <summary>
    ''' The schedule file that ships with the program.
    ''' </summary>
    Public Function GetScheduleFile() As String
        Return Path.Combine(GetAppPath(), "schedule.ini")
    End Function

    ''' <summary>
    ''' The user's settings file: the tools and icons folders.
    ''' </summary>
    Public Function GetUserFile() As String
        Return Path.Combine(GetAppPath(), "settings.ini")
    End Function

    ''' <summary>
    ''' There is no COM: makes the class of a loaded assembly whose ProgId attribute or full name
    ''' is szProgID (in any case), and throws where none fits.
    ''' </summary>
    Public Function CreateObject(ByVal szProgID As String) As Object
        For Each oAsm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            Dim aTypes() As Type
            Try
                aTypes = oAsm.GetExportedTypes()
            Catch
                ' dynamic, or a type of it needs an assembly that isn't here: it holds no tool
                Continue For
            End Try
            For Each oType As Type In aTypes
                Dim oProgId = CType(Attribute.GetCustomAttribute(oType, GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)
                If String.Equals(oType.FullName, szProgID, StringComparison.OrdinalIgnoreCase) OrElse _
                    (oProgId IsNot Nothing AndAlso String.Equals(oProgId.Value, szProgID, StringComparison.OrdinalIgnoreCase)) Then
                    Return Activator.CreateInstance(oType)
                End If
            Next
        Next
        Throw New TypeLoadException("No class for ProgID " & szProgID)
    End Function

    ''' <summary>
    ''' Name to ini: the .ini file name of a tool file or of a ProgID, so that "C:\Tools\a.b.ini"
    ''' and the ProgID "a.b" meet.
    ''' </summary>
    Public Function n2i(ByVal szName As String) As String
        szName = szName.Substring(szName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        If Not szName.EndsWith(".ini", StringComparison.OrdinalIgnoreCase) Then szName &= ".ini"
        Return szName
    End Function
#End Region

#Region "Image list"
    Public Sub SetThemeColors(ByVal imgList As ImageList)
        imgList.ColorDepth = ColorDepth.Depth32Bit
        imgList.TransparentColor = Color.Transparent
    End Sub

    Public Sub ConfigureImageList(ByVal imgList As ImageList)
        imgList.ImageSize = New Size(16, 16)
    End Sub
#End Region

End Module

''' <summary>
''' Writes the scheduler's messages to the program's log while logging is on.
''' </summary>
Module ErrHandler

    Public Enum LogType
        Information
        Message
        [Error]
    End Enum

    Public Sub Log(ByVal szMessage As String, Optional ByVal Type As LogType = LogType.Information)
        If g_bLoggingEnable AndAlso g_swLog IsNot Nothing Then
            SyncLock g_swLog
                g_swLog.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Type.ToString & ": " & szMessage)
            End SyncLock
        End If
    End Sub

End Module

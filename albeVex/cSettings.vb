''' <summary>
''' The constructor is Private, so outside code can obtain an instance only through GetcSettings.
''' The class is sealed, so no subclass can add another way in.
''' </summary>
Public NotInheritable Class cSettings
  ''' <summary>
  ''' The values are 0, 1 and 2 in declaration order. Reordering or inserting names changes the
  ''' number behind each one.
  ''' </summary>
  Public Enum LISTENING_ACTIONS
    ''' <summary>
    ''' RunContinuous is 0, so it is the mode the constructor falls back to when no ListeningMode
    ''' value is stored.
    ''' </summary>
    RunContinuous
    RunWhenLoggedOn
    RunManually
  End Enum

  ''' <summary>
  ''' ZEROSTRING is the default passed for each string key in the constructor. WindowsDir also tests
  ''' against it and returns it as its fallback.
  ''' </summary>
  Private Const ZEROSTRING As String = ""

  ' instance vars
  Private Shared _cBaseInstance As cSettings

  ''' <summary>
  ''' This field is not read from either INI file. It starts False on each new instance and changes
  ''' only through IsNTService, so it is lost when DisposecSettings drops the instance.
  ''' </summary>
  Private _bIsNTService               As Boolean


  'cSettings loaded from ELDEFEN.INI
  Private _lLogLevel                             As Integer
  Private _bAcceptsClient                        As Boolean
  Private _bOutbound                             As Boolean
  Private _szVNCServer                           As String 'Server
  Private _szRemotePCService                     As String
  Private _szEldefenINI                          As String
  ''' <summary>
  ''' This field has no property. The constructor uses it only to build the ALAREDUN.INI path, so it
  ''' must be read before that path is combined.
  ''' </summary>
  Private _szWinTOTALDir                         As String
  Private _szMachineID                           As String
  Private _szClientID                            As String
  Private _nPassportID                           As Integer
  Private _lCallAcceptType As Integer 
  Private _szName As String
  Private _szPassword As String
  Private _szConfigSVC As String
  Private _szConfigPage As String 
  Private _bSharePC As Boolean 
  Private _bAcceptAllUsers As Boolean
  ''' <summary>
  ''' This holds whatever integer the ListeningMode key gave, converted without a check. See the
  ''' conversion in the constructor.
  ''' </summary>
  Private _nListeningMode                        As LISTENING_ACTIONS
  Private _szTransferDir As String
  Private _szRemoteFolderDir As String
  Private _szScheduleDir As String
  Private _szToolDir As String
  Private _szServer As String
  Private _szDataBase As String
  Private _szDBUser As String
  Private _szDBPassword As String

  'cSettings loaded from ALAREDUN.INI
  Private _szAlaredunIni                         As String 
  Private _szIconDir As String


  ' database settings
  Public ReadOnly Property Server() As String
    Get
      Return _szServer
    End Get

  End Property
  ''' <summary>
  ''' These database values have no setter, so only code inside cSettings can change them.
  ''' </summary>
  Public ReadOnly Property Database() As String
    Get
      Return _szDataBase
    End Get

  End Property
  Public ReadOnly Property DBUser() As String
    Get
      Return _szDBUser
    End Get

  End Property
  Public ReadOnly Property DBPassword() As String
    Get
      Return _szDBPassword
    End Get

  End Property
  Public Property IsNTService() As Boolean
    Get
      Return _bIsNTService
    End Get
    Set(ByVal Value As Boolean)
      _bIsNTService = Value
    End Set
  End Property

  ''' <summary>
  ''' Each setter changes only the in-memory value of the shared instance. Nothing in cSettings
  ''' writes back to ELDEFEN.INI, so a change lasts only until the instance is replaced.
  ''' </summary>
  Public Property LogLevel() As Integer
    Get
      Return _lLogLevel
    End Get
    Set(ByVal Value As Integer)
      _lLogLevel = Value
    End Set
  End Property

  Public Property AcceptsClient() As Boolean
    Get
      Return _bAcceptsClient
    End Get
    Set(ByVal Value As Boolean)
      _bAcceptsClient = Value
    End Set
  End Property

  Public Property Outbound() As Boolean
    Get
      Return _bOutbound
    End Get
    Set(ByVal Value As Boolean)
      _bOutbound = Value
    End Set
  End Property

  Public Property VNCServer() As String
    Get
      Return _szVNCServer
    End Get
    Set(ByVal Value As String)
      _szVNCServer = Value
    End Set
  End Property

  Public Property RemotePCService() As String
    Get
      Return _szRemotePCService
    End Get
    Set(ByVal Value As String)
      _szRemotePCService = Value
    End Set
  End Property

  ''' <summary>
  ''' Shared, so this can be read without obtaining the settings instance.
  ''' </summary>
  Public Shared ReadOnly Property WindowsDir() As String
    Get
      ' a machine with no Windows folder (Mono on Linux) takes the one that windir names
      Dim szDir As String = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
      ' GetFolderPath returns an empty string, not Nothing, when the folder is not found. That is
      ' why the test compares with ZEROSTRING instead of checking for Nothing.
      If szDir = ZEROSTRING Then szDir = Environment.GetEnvironmentVariable("windir")
      ' GetEnvironmentVariable gives Nothing when windir is unset. The coalesce turns that into an
      ' empty string, so callers such as EldefenINI never receive Nothing.
      Return If(szDir, ZEROSTRING)
    End Get
  End Property

  Public Shared ReadOnly Property EldefenINI() As String
    Get
      ' The path is computed afresh on each read. If WindowsDir is empty, Path.Combine("",
      ' "ELDEFEN.INI") yields just "ELDEFEN.INI", a relative path resolved against the process's
      ' current directory.
      Return IO.Path.Combine(WindowsDir, "ELDEFEN.INI")
    End Get
  End Property

  Public Property MachineID() As String
    Get
      Return _szMachineID
    End Get
    Set(ByVal Value As String)
      _szMachineID = Value
    End Set
  End Property

  Public Property ClientID() As String
    Get
      Return _szClientID
    End Get
    Set(ByVal Value As String)
      _szClientID = Value
    End Set
  End Property

  Public Property PassPortID() As Integer
    Get
      Return _nPassportID
    End Get
    Set(ByVal Value As Integer)
      _nPassportID = Value
    End Set
  End Property

  Public Property CallAcceptType() As Integer
    Get
      Return _lCallAcceptType
    End Get
    Set(ByVal Value As Integer)
      _lCallAcceptType = Value
    End Set
  End Property

  Public Property Name() As String
    Get
      Return _szName
    End Get
    Set(ByVal Value As String)
      _szName = Value
    End Set
  End Property

  Public Property Password() As String
    Get
      Return _szPassword
    End Get
    Set(ByVal Value As String)
      _szPassword = Value
    End Set
  End Property

  ''' <summary>
  ''' Unlike Name and Password, ConfigPage and ConfigSVC have no setter.
  ''' </summary>
  Public ReadOnly Property ConfigPage() As String
    Get
      Return _szConfigPage
    End Get
  End Property

  Public ReadOnly Property ConfigSVC() As String
    Get
      Return _szConfigSVC
    End Get
  End Property

  Public Property SharePC() As Boolean
    Get
      Return _bSharePC
    End Get
    Set(ByVal Value As Boolean)
      _bSharePC = Value
    End Set
  End Property

  Public Property AcceptAllUsers() As Boolean
    Get
      Return _bAcceptAllUsers
    End Get
    Set(ByVal Value As Boolean)
      _bAcceptAllUsers = Value
    End Set
  End Property

  Public Property ListeningAction() As LISTENING_ACTIONS
    Get
      Return _nListeningMode
    End Get
    Set(ByVal Value As LISTENING_ACTIONS)
      _nListeningMode = Value
    End Set
  End Property

  ''' <summary>
  ''' Like the other directory properties, this is read-only to callers and set only inside
  ''' cSettings.
  ''' </summary>
  Public ReadOnly Property TransferDir() As String
    Get
      Return _szTransferDir
    End Get
  End Property

  Public ReadOnly Property RemoteFolderDir() As String
    Get
      Return _szRemoteFolderDir
    End Get
  End Property

  Public ReadOnly Property ScheduleDir() As String
    Get
      Return _szScheduleDir
    End Get
  End Property

  Public ReadOnly Property ToolDir() As String
    Get
      Return _szToolDir
    End Get
  End Property

  Public ReadOnly Property IconDir() As String
    Get
      Return _szIconDir
    End Get
  End Property

  Public ReadOnly Property AlaredunIni() As String
    Get
      Return _szAlaredunIni
    End Get
  End Property

  ''' <summary>
  ''' The first call runs the constructor, which reads both INI files; later calls return that same
  ''' object. A value changed through a setter is therefore seen by every caller, and edits to the
  ''' files after the first call are not picked up.
  ''' </summary>
  Public Shared Function GetcSettings() As cSettings
    If _cBaseInstance Is Nothing Then _cBaseInstance = New cSettings
    Return _cBaseInstance
  End Function

  ' constructor
  ''' <summary>
  ''' Each value is the key of the field's name, less its prefix, in the [Settings] section; a
  ''' missing file or key leaves it empty (0, False). ALAREDUN.INI sits in WinTOTALDir, by default
  ''' the program's folder.
  ''' </summary>
  Private Sub New()
    ' One section name serves both files, so the IconDir lookup in ALAREDUN.INI also uses
    ' [Settings].
    Const S As String = "Settings"
    ' EldefenINI is evaluated once here, so every read below uses the same path.
    _szEldefenINI = EldefenINI
    Dim szIni As String = _szEldefenINI
    _lLogLevel = IniReader.ReadInteger(szIni, S, "LogLevel", 0)
    _bAcceptsClient = IniReader.ReadBoolean(szIni, S, "AcceptsClient", False)
    _bOutbound = IniReader.ReadBoolean(szIni, S, "Outbound", False)
    _szVNCServer = IniReader.ReadString(szIni, S, "VNCServer", ZEROSTRING)
    _szRemotePCService = IniReader.ReadString(szIni, S, "RemotePCService", ZEROSTRING)
    ' WinTOTALDir is the only key whose default is neither empty nor zero. ALAREDUN.INI is located
    ' from it after all ELDEFEN.INI reads are done.
    _szWinTOTALDir = IniReader.ReadString(szIni, S, "WinTOTALDir", AppDomain.CurrentDomain.BaseDirectory)
    _szMachineID = IniReader.ReadString(szIni, S, "MachineID", ZEROSTRING)
    _szClientID = IniReader.ReadString(szIni, S, "ClientID", ZEROSTRING)
    _nPassportID = IniReader.ReadInteger(szIni, S, "PassportID", 0)
    _lCallAcceptType = IniReader.ReadInteger(szIni, S, "CallAcceptType", 0)
    _szName = IniReader.ReadString(szIni, S, "Name", ZEROSTRING)
    _szPassword = IniReader.ReadString(szIni, S, "Password", ZEROSTRING)
    _szConfigSVC = IniReader.ReadString(szIni, S, "ConfigSVC", ZEROSTRING)
    _szConfigPage = IniReader.ReadString(szIni, S, "ConfigPage", ZEROSTRING)
    _bSharePC = IniReader.ReadBoolean(szIni, S, "SharePC", False)
    _bAcceptAllUsers = IniReader.ReadBoolean(szIni, S, "AcceptAllUsers", False)
    ' CType does no range check. A stored 1 gives RunWhenLoggedOn, but a stored 7 gives a
    ' LISTENING_ACTIONS value equal to none of the three names, so a comparison against each named
    ' member fails.
    _nListeningMode = CType(IniReader.ReadInteger(szIni, S, "ListeningMode", 0), LISTENING_ACTIONS)
    _szTransferDir = IniReader.ReadString(szIni, S, "TransferDir", ZEROSTRING)
    _szRemoteFolderDir = IniReader.ReadString(szIni, S, "RemoteFolderDir", ZEROSTRING)
    _szScheduleDir = IniReader.ReadString(szIni, S, "ScheduleDir", ZEROSTRING)
    _szToolDir = IniReader.ReadString(szIni, S, "ToolDir", ZEROSTRING)
    _szServer = IniReader.ReadString(szIni, S, "Server", ZEROSTRING)
    _szDataBase = IniReader.ReadString(szIni, S, "DataBase", ZEROSTRING)
    _szDBUser = IniReader.ReadString(szIni, S, "DBUser", ZEROSTRING)
    _szDBPassword = IniReader.ReadString(szIni, S, "DBPassword", ZEROSTRING)

    ' For example, a WinTOTALDir of D:\Apps gives D:\Apps\ALAREDUN.INI. An empty WinTOTALDir gives
    ' the bare relative name ALAREDUN.INI.
    _szAlaredunIni = IO.Path.Combine(_szWinTOTALDir, "ALAREDUN.INI")
    ' IconDir is the only value taken from ALAREDUN.INI, and it depends on the WinTOTALDir read
    ' above.
    _szIconDir = IniReader.ReadString(_szAlaredunIni, S, "IconDir", ZEROSTRING)
  End Sub

  ''' <summary>
  ''' This is an instance method, yet it clears the shared field. References that callers already
  ''' hold keep working with their old values. The next GetcSettings call builds a fresh instance
  ''' that rereads both files, losing setter changes and IsNTService.
  ''' </summary>
  Public Sub DisposecSettings()
    _cBaseInstance = Nothing
  End Sub
End Class

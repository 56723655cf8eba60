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
    RunContinuous
    RunWhenLoggedOn
    RunManually
  End Enum

  Private Const ZEROSTRING As String = ""

  ' instance vars
  Private Shared _cBaseInstance As cSettings

  Private _bIsNTService               As Boolean


  'cSettings loaded from ELDEFEN.INI
  Private _lLogLevel                             As Integer
  Private _bAcceptsClient                        As Boolean
  Private _bOutbound                             As Boolean
  Private _szVNCServer                           As String 'Server
  Private _szRemotePCService                     As String
  Private _szEldefenINI                          As String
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
    End Get

  End Property
  ''' <summary>
  ''' These database values have no setter, so only code inside cSettings can change them.
  ''' </summary>
  Public ReadOnly Property Database() As String
    Get
    End Get

  End Property
  Public ReadOnly Property DBUser() As String
    Get
    End Get

  End Property
  Public ReadOnly Property DBPassword() As String
    Get
    End Get

  End Property
  Public Property IsNTService() As Boolean
    Get
    End Get
    Set(ByVal Value As Boolean)
    End Set
  End Property

  Public Property LogLevel() As Integer
    Get
    End Get
    Set(ByVal Value As Integer)
    End Set
  End Property

  Public Property AcceptsClient() As Boolean
    Get
    End Get
    Set(ByVal Value As Boolean)
    End Set
  End Property

  Public Property Outbound() As Boolean
    Get
    End Get
    Set(ByVal Value As Boolean)
    End Set
  End Property

  Public Property VNCServer() As String
    Get
    End Get
    Set(ByVal Value As String)
    End Set
  End Property

  Public Property RemotePCService() As String
    Get
    End Get
    Set(ByVal Value As String)
    End Set
  End Property

  ''' <summary>
  ''' Shared, so this can be read without obtaining the settings instance.
  ''' </summary>
  Public Shared ReadOnly Property WindowsDir() As String
    Get
    End Get
  End Property

  Public Shared ReadOnly Property EldefenINI() As String
    Get
    End Get
  End Property

  Public Property MachineID() As String
    Get
    End Get
    Set(ByVal Value As String)
    End Set
  End Property

  Public Property ClientID() As String
    Get
    End Get
    Set(ByVal Value As String)
    End Set
  End Property

  Public Property PassPortID() As Integer
    Get
    End Get
    Set(ByVal Value As Integer)
    End Set
  End Property

  Public Property CallAcceptType() As Integer
    Get
    End Get
    Set(ByVal Value As Integer)
    End Set
  End Property

  Public Property Name() As String
    Get
    End Get
    Set(ByVal Value As String)
    End Set
  End Property

  Public Property Password() As String
    Get
    End Get
    Set(ByVal Value As String)
    End Set
  End Property

  Public ReadOnly Property ConfigPage() As String
    Get
    End Get
  End Property

  Public ReadOnly Property ConfigSVC() As String
    Get
    End Get
  End Property

  Public Property SharePC() As Boolean
    Get
    End Get
    Set(ByVal Value As Boolean)
    End Set
  End Property

  Public Property AcceptAllUsers() As Boolean
    Get
    End Get
    Set(ByVal Value As Boolean)
    End Set
  End Property

  Public Property ListeningAction() As LISTENING_ACTIONS
    Get
    End Get
    Set(ByVal Value As LISTENING_ACTIONS)
    End Set
  End Property

  ''' <summary>
  ''' Like the other directory properties, this is read-only to callers and set only inside
  ''' cSettings.
  ''' </summary>
  Public ReadOnly Property TransferDir() As String
    Get
    End Get
  End Property

  Public ReadOnly Property RemoteFolderDir() As String
    Get
    End Get
  End Property

  Public ReadOnly Property ScheduleDir() As String
    Get
    End Get
  End Property

  Public ReadOnly Property ToolDir() As String
    Get
    End Get
  End Property

  Public ReadOnly Property IconDir() As String
    Get
    End Get
  End Property

  Public ReadOnly Property AlaredunIni() As String
    Get
    End Get
  End Property

  Public Shared Function GetcSettings() As cSettings
  End Function

  ' constructor
  Private Sub New()
  End Sub

  Public Sub DisposecSettings()

  End Sub
End Class

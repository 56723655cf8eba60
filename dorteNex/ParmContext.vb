' Carries the data of one plugin call: a machine ID, a passport ID and a result object that a
' plugin fills in. The parameterised public constructors all lead into the private three-argument
' one, which uses an empty passport and a False commands flag where the caller gives none. The
' copy constructor also takes over the other context's Result.
Imports gardeTix

Class ParmContext
    Implements gardeTix.IPluginContext

    Private _szMachineID, _szPassportID As String
    Private _oResult As Object
    Private _bCommandsExist As Boolean

    ''' <summary>
    ''' Leaves every field at its default, so MachineID and PassportID start as Nothing rather than
    ''' an empty string.
    ''' </summary>
    Public Sub New()

    End Sub

    Private Sub New(ByVal _MachineID As String, ByVal _PassportID As String, ByVal _CommandsExist As Boolean)
        _szMachineID = _MachineID
        _szPassportID = _PassportID
        _bCommandsExist = _CommandsExist
    End Sub

    Public Sub New(ByVal _MachineID As String, ByVal _CommandsExist As Boolean)
        Me.New(_MachineID, "", _CommandsExist)
    End Sub

    Public Sub New(ByVal _MachineID As String)
        Me.New(_MachineID, False)
    End Sub

    ''' <summary>
    ''' A copy of another context: its machine, passport and result.
    ''' </summary>
    Public Sub New(ByVal iContext As gardeTix.IPluginContext)
        Me.New(iContext.MachineID, iContext.PassportID, False)
        _oResult = iContext.Result
    End Sub

    Public Property MachineID() As String Implements gardeTix.IPluginContext.MachineID
        Get
            Return _szMachineID
        End Get
        Set(ByVal Value As String)
            _szMachineID = Value
        End Set
    End Property


    Public Property PassportID() As String Implements gardeTix.IPluginContext.PassportID
        Get
            Return _szPassportID
        End Get
        Set(ByVal Value As String)
            _szPassportID = Value
        End Set
    End Property

    Public Property Result() As Object Implements gardeTix.IPluginContext.Result
        Get
            Return _oResult
        End Get
        Set(ByVal Value As Object)
            _oResult = Value
        End Set
    End Property

End Class

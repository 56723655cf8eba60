Imports gardeTix

''' <summary>
''' A class with no access modifier is Friend, so it is visible only inside this assembly.
''' </summary>
Class ParmContext
    Implements gardeTix.IPluginContext

    Private _szMachineID, _szPassportID As String
    Private _oResult As Object

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Private, so outside code cannot pass a PassportID through a constructor.
    ''' </summary>
    Private Sub New(ByVal _MachineID As String, ByVal _PassportID As String, ByVal _CommandsExist As Boolean)

    End Sub

    Public Sub New(ByVal _MachineID As String, ByVal _CommandsExist As Boolean)

    End Sub

    Public Sub New(ByVal _MachineID As String)

    End Sub

    Public Sub New(ByVal iContext As gardeTix.IPluginContext)

    End Sub

    Public Property MachineID() As String Implements gardeTix.IPluginContext.MachineID
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property


    Public Property PassportID() As String Implements gardeTix.IPluginContext.PassportID
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    ''' <summary>
    ''' Typed Object, so any value fits and readers must cast it.
    ''' </summary>
    Public Property Result() As Object Implements gardeTix.IPluginContext.Result
        Get

        End Get
        Set(ByVal Value As Object)
        End Set
    End Property

End Class

Namespace My.Resources

    ''' <summary>
    ''' The program's resources, read from Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private m_ResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If m_ResourceManager Is Nothing Then
                    m_ResourceManager = New Global.System.Resources.ResourceManager("dorteNex.Resources", GetType(Resources).Assembly)
                End If
                Return m_ResourceManager
            End Get
        End Property

        Friend ReadOnly Property SchedIcon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SchedIcon"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace

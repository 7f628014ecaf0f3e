Namespace My.Resources

    ''' <summary>
    ''' The images of My Project\Resources.resx (written by hand: the SDK build generates no
    ''' Resources.Designer.vb).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private m_resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If m_resourceManager Is Nothing Then
                    m_resourceManager = New Global.System.Resources.ResourceManager("Ralvaria.Mapping.Resources", GetType(Resources).Assembly)
                End If
                Return m_resourceManager
            End Get
        End Property

        Friend ReadOnly Property Device_Location As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Device_Location"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property demuster As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("demuster"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace

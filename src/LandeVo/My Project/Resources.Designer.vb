' My.Resources of LandeVo: the images of My Project/Resources.resx.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LandeVo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property network_offline_m() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("network_offline_m"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property network_receive_m() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("network_receive_m"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace

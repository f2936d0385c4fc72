Namespace My.Resources

    ''' <summary>The project's resources: the two button backgrounds and FormCollaboration's page background (blank placeholders).</summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("WeldeBex.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property bt_bg() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("bt_bg"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bg_not() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("bg_not"), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property bg_login() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("bg_login"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace

' The My.Resources.Resources class the forms read (their logo, reset and 3D images), over My/Resources.resx.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Create3DDeliverables.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property DOT_Logo_Vertical() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DOT_Logo_Vertical"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Reset() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Reset"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Icon3D() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Icon3D"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace

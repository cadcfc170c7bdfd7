' The My.Resources the form reads: the explanatory pictures its fields show on hover and the form's icon, over
' My/Resources.resx (blank placeholders: the pictures are not in the part).
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SuperSection.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Icon1() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Icon1"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property BeamOffset() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BeamOffset"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DeckSlope() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeckSlope"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DeckWidth() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeckWidth"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GutterBarriers() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GutterBarriers"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LeftCoping() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LeftCoping"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LeftDeckSlope() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LeftDeckSlope"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LeftGutter() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LeftGutter"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PedBikeBarriers() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PedBikeBarriers"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RightCoping() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RightCoping"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RightDeckSlope() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RightDeckSlope"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RightGutter() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RightGutter"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SidewalkCurb() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SidewalkCurb"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SidewalkSlope() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SidewalkSlope"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SteelGirder() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SteelGirder"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UniformSlope2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("UniformSlope2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace

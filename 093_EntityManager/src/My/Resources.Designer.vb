' The My.Resources.Resources class the palette reads (its toolbar and menu images, the palette and menu icons), over
' My/Resources.resx: blank placeholders under the names the files read.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("EntityManagerCore.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AnnotativeFont() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AnnotativeFont"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Arc() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Arc"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AssignArea() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AssignArea"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AssignPayitems() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AssignPayitems"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BlankYieldSignBBG() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BlankYieldSignBBG"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Categories() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Categories"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CategoriesOff() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CategoriesOff"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Circle() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Circle"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClearFilter() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ClearFilter"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClearHighlighted() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ClearHighlighted"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClearHighlighted1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ClearHighlighted1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Collapse() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Collapse"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delete"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EditPayitems() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("EditPayitems"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ellipse() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ellipse"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ellipsearc() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ellipsearc"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Expand() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Expand"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Filter() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Filter"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HighlightWith() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HighlightWith"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HighlightWithSelected() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HighlightWithSelected"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HighlightWithout() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HighlightWithout"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Horizontal() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Horizontal"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property InsertBlock() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("InsertBlock"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Label() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Label"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LabelDelete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LabelDelete"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LabelID() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LabelID"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Line() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Line"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Magnify() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Magnify"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MatchProp() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MatchProp"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Mline() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Mline"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Offset() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Offset"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenDatabase() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenDatabase"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Organize() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Organize"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PavementMarking() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PavementMarking"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PickObject() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PickObject"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Plus() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Plus"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Polygon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Polygon"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Polyline() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Polyline"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Properties() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Properties"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ReapplyFilter() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ReapplyFilter"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Rectangle() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Rectangle"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Refresh() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Refresh"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RemovePayitems() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RemovePayitems"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ReplacePayitems() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ReplacePayitems"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Search"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SetLayer() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SetLayer"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Spline() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Spline"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Yield() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Yield"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _Select() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_Select"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property id() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("id"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property information3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("information3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property text() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("text"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EMXTRUCK() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("EMXTRUCK"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property QTO_TRUCK_Small() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("QTO_TRUCK_Small"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property id16x16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("id16x16"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AssignPayitems1() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AssignPayitems1"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ReplacePayitems1() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ReplacePayitems1"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AssignArea1() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AssignArea1"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property RemovePayitems1() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("RemovePayitems1"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property EditPayitems1() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("EditPayitems1"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property MatchProp1() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("MatchProp1"), Global.System.Drawing.Icon)
            End Get
        End Property

    End Module

End Namespace

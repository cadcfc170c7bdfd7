Imports Bentley.Interop.MicroStationDGN

''' <summary>
''' Zooms the last used view to an element, as the QC grids do when a row header is double-clicked.
''' </summary>
Friend Module ViewUtilities

    ''' <summary>
    ''' Centres the last used view on the element's range (with a quarter of its size around it) and, when
    ''' hilite is set, draws the element highlighted.
    ''' </summary>
    Public Sub ZoomExtents(ByVal ele As Element, ByVal hilite As Boolean)
        If ele Is Nothing Then Return
        Dim view As View = m_App.CommandState.LastView
        Dim range As Range3d = ele.Range
        Dim width As Double = Math.Max(range.High.X - range.Low.X, 1.0) * 1.5
        Dim height As Double = Math.Max(range.High.Y - range.Low.Y, 1.0) * 1.5
        Dim origin As Point3d
        origin.X = (range.Low.X + range.High.X - width) / 2
        origin.Y = (range.Low.Y + range.High.Y - height) / 2
        origin.Z = range.Low.Z
        Dim extents As Point3d
        extents.X = width
        extents.Y = height
        extents.Z = Math.Max(range.High.Z - range.Low.Z, 0)
        view.Origin = origin
        view.Extents = extents
        If hilite Then
            ele.IsHighlighted = True
            ele.Redraw(MsdDrawingMode.Hilite)
        End If
        view.Redraw()
    End Sub

End Module

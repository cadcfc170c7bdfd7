''' <summary>
''' GraphicsPlane
''' Responsible for creating, managing, and drawing DrawingObjects, their elements and contents.
''' </summary>
Public Class GraphicsPlane

    ''' <summary>
    ''' Mutable RGB triple that HSL2RGB returns. The widening operator lets it be assigned straight
    ''' to a Color, which comes out with alpha 255 through the three-argument Color.FromArgb. The
    ''' narrowing operator copies R, G and B from a Color and drops its alpha.
    ''' </summary>
    Public Class ColorRGB
        Public R As Byte
        Public G As Byte
        Public B As Byte

        ''' <summary>
        ''' Leaves R, G and B at 0, which is black, until the caller sets them, as HSL2RGB does.
        ''' </summary>
        Sub New()
        End Sub

        Sub New(ByVal value As Color)
            R = value.R
            G = value.G
            B = value.B
        End Sub

        ''' <summary>
        ''' Widening, so a ColorRGB converts implicitly wherever a Color is expected, as in
        ''' getRainbowColor returning the result of HSL2RGB.
        ''' </summary>
        Shared Widening Operator CType(ByVal rgb As ColorRGB) As Color
            Return Color.FromArgb(rgb.R, rgb.G, rgb.B)
        End Operator
        ''' <summary>
        ''' Narrowing, so going from Color to ColorRGB needs an explicit CType when Option Strict is
        ''' on.
        ''' </summary>
        Shared Narrowing Operator CType(ByVal c As Color) As ColorRGB
            Return New ColorRGB(c)
        End Operator
    End Class
    ' Used for storing the original coordinate range of all
    ' drawing objects.  Coordinate ranges can change as zooming
    ' occurs on the GraphicsPlane and when the GraphicsPlane
    ' is cleared.
    Private origrange As CoordRange

    ' Holds the DrawObject(s) that show graphically
    Private drawObjects As System.Collections.ArrayList
    ' Holds the Coordinate Ranges for current zoom levels
    Private viewArray As System.Collections.ArrayList
    ''' <summary>
    ''' Off-screen bitmap that every Draw method renders into through elementGraphics. The Paint
    ''' handler copies it to the screen, and ClearAll and Load replace both with a fresh bitmap the
    ''' size of the plane minus the zoom toolbar.
    ''' </summary>
    Private elementBit As Bitmap
    Private elementGraphics As Graphics
    ''' <summary>
    ''' Position in viewArray of the view now shown. ZoomCoordinates, the Integer setWindowCoords
    ''' and InitializeCoordinates set it to the index of the range they append, and the Next and
    ''' Previous buttons move it by one.
    ''' </summary>
    Private iViewNdx As Integer
    ''' <summary>
    ''' Pixel size of the drawing area. The height leaves out the zoom toolbar, so world coordinates
    ''' map only onto the part of the plane that is drawn.
    ''' </summary>
    Private wWidth As Integer
    Private wHeight As Integer

    ''' <summary>
    ''' mouseox and mouseoy hold where the mouse button last went down, and mousex and mousey hold
    ''' the latest pointer position. Together they bound the rubber-band zoom box and anchor the
    ''' on-screen readouts.
    ''' </summary>
    Private mouseox As Integer
    Private mouseoy As Integer
    Private mousex As Integer
    Private mousey As Integer

    ' used for Tag of zoom pic box: define constants for
    Public Const NE As Integer = 1
    Public Const NW As Integer = 2
    Public Const SW As Integer = 3
    Public Const SE As Integer = 4

    ''' <summary>
    ''' True between MouseDown and MouseUp. Paint draws the rubber-band box only while this is set
    ''' and cmd is ZOOMDYNAMIC.
    ''' </summary>
    Private bIsMouseDown As Boolean

    ''' <summary>
    ''' World coordinates of the whole visible window after setWindowCoords pads the requested range
    ''' to the panel's aspect ratio. Panning, zooming in and out, recentring and the grid all start
    ''' from these.
    ''' </summary>
    Dim originX, originY, extentsX, extentsY As Double
    ''' <summary>
    ''' Pixels per world unit. After setWindowCoords, HeightFactor holds the single scale that
    ''' scaleXCoor and scaleYCoor use for both axes.
    ''' </summary>
    Dim WidthFactor, HeightFactor As Double
    ''' <summary>
    ''' World X of the left edge and world Y of the top edge of the drawing area. translateX and
    ''' translateY subtract them before scaling, and restoreX and restoreY add them back.
    ''' </summary>
    Dim xShift, yShift As Double

    'this holds screen Point x,y
    Private ScreenPt As PointF

    'Commands, such as Zoom, Move, etc.
    Public cmd As CommandState

    ''' <summary>
    ''' Pens and brushes shared by the drawing methods. DrawAnObject restyles currentPen for each
    ''' object, and lines, arcs, spirals and curves draw with it. The point symbol methods replace
    ''' pointPen and pointBrush on every call.
    ''' </summary>
    Public linePen As Pen
    Public arcPen As Pen
    Public spiralPen As Pen
    Public currentPen As Pen
    Public pointPen As Pen
    ''' <summary>
    ''' gridPen and gridBrush draw the grid lines and their labels in DrawGrid. In Paint, actionPen
    ''' outlines the rubber-band box and cursorBrush writes the cursor readouts.
    ''' </summary>
    Public gridPen As Pen
    Public gridBrush As SolidBrush
    Public actionPen As Pen
    Public actionBrush As SolidBrush
    Public cursorBrush As SolidBrush
    Public pointBrush As SolidBrush
    Public labelFontFamily As FontFamily
    ''' <summary>
    ''' Load builds labelFont from labelFontFamily at 10 pixels, and it is used for point names,
    ''' grid labels and cursor readouts.
    ''' </summary>
    Public labelFont As Font

    ''' <summary>
    ''' Space-separated DrawObject indexes last passed to ShowDesignElements. HideDesignElements
    ''' uses them to turn off exactly those elements before the next set is shown.
    ''' </summary>
    Dim lastIndexes As String

    ''' <summary>
    ''' DrawGrid draws nothing while _showGrid is False.
    ''' </summary>
    Private _showGrid As Boolean
    Private _zoomMargin As Double

    'Indicates if this GraphicsPlane is for transect view
    Private _sectionMode As Boolean
    ''' <summary>
    ''' Objects that Paint draws as highlights on top of the cached bitmap; Nothing means no
    ''' highlight.
    ''' </summary>
    Private _CurrentObject As List(Of DrawObject)
    ''' <summary>
    ''' When this list holds any object, DrawAllObjects draws it instead of drawObjects, and the
    ''' zoom-all button zooms to it through ZoomToDesignObjects.
    ''' </summary>
    Private _crossSectionObjects As ArrayList

#Region "Public Subroutines"
    Public Property ShowGrid() As Boolean
        Get
            Return _showGrid
        End Get
        Set(ByVal Value As Boolean)
            _showGrid = Value
        End Set
    End Property
    Public Property ZoomMargin() As Double
        Get
            Return _zoomMargin
        End Get
        Set(ByVal Value As Double)
            _zoomMargin = Value
        End Set
    End Property

    Public Property SectionMode As Boolean
        Get
            Return _sectionMode
        End Get
        Set(ByVal Value As Boolean)
            _sectionMode = Value
        End Set
    End Property

    Public Property CurrentObjects As List(Of DrawObject)
        Get
            Return _CurrentObject
        End Get
        Set(ByVal Value As List(Of DrawObject))
            _CurrentObject = Value
        End Set
    End Property

    Public Property CrossSectionObjects As ArrayList
        Get
            Return _crossSectionObjects
        End Get
        Set(ByVal Value As ArrayList)
            _crossSectionObjects = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the profile element data kept in moduleElevationUtils; DrawVericalLineWithCircle
    ''' passes it to getElevationAtStation.
    ''' </summary>
    Private Function ProfileElementData() As SortedList
        Return moduleElevationUtils.CurrentProfileElementData
    End Function

    ''' <summary>
    ''' Profile name shown in the elevation tracking label.
    ''' </summary>
    Private Function ProfileName() As String
        Return moduleElevationUtils.ProfileName
    End Function

    ''' <summary>
    ''' Adds a DrawObject to the list of DrawObject(s); returns the index of last item added.
    ''' </summary>
    Public Function AddDrawingObject(ByVal drwObj As DrawObject) As Integer
        ' ArrayList.Add returns the zero-based position of the new item, which is the index the
        ' other index-based methods here expect.
        Return drawObjects.Add(drwObj)
    End Function

    ''' <summary>
    ''' Returns the DrawObject(s) at the specified index.
    ''' </summary>
    Public Function GetDrawObjectAt(ByVal index As Integer) As DrawObject
        ' Throws ArgumentOutOfRangeException for an index outside 0 to ObjectCount - 1, and
        ' InvalidCastException if the item there is not a DrawObject.
        Return DirectCast(drawObjects.Item(index), DrawObject)
    End Function

    ''' <summary>
    ''' Sets the DrawObject at the specified index.
    ''' </summary>
    Public Sub SetDrawObjectAt(ByVal index As Integer, ByVal drwObject As DrawObject)
        drawObjects.Item(index) = drwObject
    End Sub

    ''' <summary>
    ''' Sets the DrawObject's visibility.
    ''' </summary>
    Public Sub SetDrawObjVisible(ByVal dObj As DrawObject, ByVal bShow As Boolean)
        ' Only the object's Show flag changes; nothing is redrawn until RedrawAll.
        dObj.Show = bShow
    End Sub
    ''' <summary>
    ''' Sets the DrawObject's visibility at the specified index.
    ''' </summary>
    Public Sub SetDrawObjVisible(ByVal index As Integer, ByVal bShow As Boolean)
        ' Reads the object at the index, sets Show and stores it back at the same index.
        Dim drw As DrawObject = DirectCast(drawObjects.Item(index), DrawObject)
        drw.Show = bShow
        drawObjects.Item(index) = drw
    End Sub

    ''' <summary>
    ''' Display DrawObject's Elements based on matching DrawingObject.Index to passed index
    ''' </summary>
    ''' <param name="indexes">Indexes of DrawObjects Elements to display</param>
    Public Sub ShowDesignElements(ByVal indexes As String)
        ' The previously shown set is turned off first, so only the objects named in indexes end
        ' up with visible elements.
        HideDesignElements()
        Dim istr As String
        ' Splitting on single spaces yields empty pieces for doubled or trailing spaces, and those
        ' are skipped. Every other piece must parse as an Int32 or Convert.ToInt32 throws. For
        ' example, "3  7 " shows the elements of objects 3 and 7.
        For Each istr In Split(indexes, " ")
            If Not istr = "" Then ShowDesignElement(Convert.ToInt32(istr))
        Next
        ' Remembered as given, even when it names non-design objects, which ShowDesignElement and
        ' HideDesignElement leave untouched.
        lastIndexes = indexes
    End Sub

    ''' <summary>
    ''' Set DrawingElements's Visibility to False
    ''' </summary>
    Public Sub HideDesignElements()
        Dim istr As String
        For Each istr In Split(lastIndexes, " ")
            If Not istr = "" Then HideDesignElement(Convert.ToInt32(istr))
        Next
        ' Cleared, so a second call in a row changes nothing.
        lastIndexes = ""
    End Sub

    ''' <summary>
    ''' Set DrawingElement's Visibility to False
    ''' </summary>
    Private Sub HideDesignElement(ByVal index As Integer)
        Dim drwObj As DrawObject = DirectCast(drawObjects.Item(index), DrawObject)
        ' Only objects whose GeomType equals the GeomDesign style name are touched. The object's
        ' own Show flag stays as it is; only its elements' ShowElement flags change, and
        ' DrawAnElement checks those.
        If drwObj.GeomType = moduleStyles.Styles.GeomDesign.ToString Then
            For Each element As DrawingElement In drwObj.Elements
                element.ShowElement = False
            Next
            drawObjects.Item(index) = drwObj
        End If
    End Sub

    ''' <summary>
    ''' Set DrawingElement's Visibility to True
    ''' </summary>
    Private Sub ShowDesignElement(ByVal index As Integer)
        Dim drwObj As DrawObject = DirectCast(drawObjects.Item(index), DrawObject)
        If drwObj.GeomType = moduleStyles.Styles.GeomDesign.ToString Then
            For Each element As DrawingElement In drwObj.Elements
                element.ShowElement = True
            Next
            drawObjects.Item(index) = drwObj
        End If
    End Sub

    ''' <summary>
    ''' Sets all DrawObjects visibility to False
    ''' </summary>
    Public Sub HideAllObjects()
        ' Walks every index from 0 to ObjectCount - 1; with no objects the loop body never runs.
        Dim indx As Integer = 0
        Dim iCount As Integer = ObjectCount() - 1
        For indx = indx To iCount
            SetDrawObjVisible(indx, False)
        Next indx
    End Sub

    ''' <summary>
    ''' Set the Zoom Range to range of objects with indexes passed as string 
    ''' Example: "1 5 9 10" zoom to range of 1,5,9,10. 
    ''' </summary>
    ''' <param name="indexes">String of numbers of DrawObjects indexes to zoom to</param>
    ''' <remarks>indexes should be separated by " " and start with first index</remarks>
    Public Sub ZoomToObjects(ByVal indexes As String)

        ' Nothing or empty input leaves both the view and visibility unchanged.
        If indexes Is Nothing Then Exit Sub
        If indexes = "" Then Exit Sub

        Dim strs() As String = Split(indexes, " ")
        ' The extents start from the first index's range, so the min and max comparisons below
        ' have a real starting box. When the first piece is empty, as with input that starts with
        ' a space, they start from a default CoorExtents instead.
        Dim ce As CoorExtents = New CoorExtents()
        If strs.Count > 0 Then
            Dim icurrent As Integer
            If strs(0) <> "" Then
                ' Int on a string converts it to a number and takes its floor; a non-numeric piece
                ' throws.
                icurrent = Int(strs(0))
                ce = New CoorExtents(getObjectRange(icurrent))
            End If
            Dim indexstr As String
            Dim tmpCR As CoordRange
            Dim index As Integer
            ' Each listed object is made visible, and its range is merged by keeping the smallest
            ' origin and the largest extents. For example, ranges (0,0)-(10,5) and (4,-2)-(20,3)
            ' give (0,-2)-(20,5).
            For Each indexstr In strs
                If indexstr <> "" Then
                    index = Int(indexstr)
                    SetDrawObjVisible(index, True)
                    tmpCR = getObjectRange(index)
                    If tmpCR.OriginX < ce.OriginX Then ce.OriginX = tmpCR.OriginX
                    If tmpCR.OriginY < ce.OriginY Then ce.OriginY = tmpCR.OriginY
                    If tmpCR.ExtentsX > ce.ExtentsX Then ce.ExtentsX = tmpCR.ExtentsX
                    If tmpCR.ExtentsY > ce.ExtentsY Then ce.ExtentsY = tmpCR.ExtentsY
                End If
            Next
            ' ZoomToExtents squares the merged box, adds a margin and redraws.
            ZoomToExtents(ce)
        End If

    End Sub

    ''' <summary>
    ''' Zooms to the range of all CrossSectionObjects
    ''' </summary>
    Public Sub ZoomToDesignObjects(ByVal ZoomToDesign As Boolean)

        ' Nothing happens when there are no cross-section objects.
        If CrossSectionObjects.Count > 0 Then

            Dim ce As New CoorExtents
            ' The first cross-section object seeds the extents. When it has no elements, the
            ' second object seeds them instead and ZoomToDesign is switched off, so the loop below
            ' merges every object that has elements.
            ce = New CoorExtents(getObjectRange(CrossSectionObjects(0)))
            If CrossSectionObjects(0).Elements.Count = 0 Then
                ce = New CoorExtents(getObjectRange(CrossSectionObjects(1)))
                ZoomToDesign = False
            End If

            Dim tmpCR As CoordRange

            ' Every object with elements is made visible. With ZoomToDesign True only the seed
            ' object's range is used; otherwise each range is merged in by smallest origin and
            ' largest extents.
            For Each cso As DrawObject In CrossSectionObjects
                If cso.Elements.Count > 0 Then
                    SetDrawObjVisible(cso, True)
                    If Not ZoomToDesign Then

                        tmpCR = getObjectRange(cso)

                        If tmpCR.OriginX < ce.OriginX Then ce.OriginX = tmpCR.OriginX
                        If tmpCR.OriginY < ce.OriginY Then ce.OriginY = tmpCR.OriginY
                        If tmpCR.ExtentsX > ce.ExtentsX Then ce.ExtentsX = tmpCR.ExtentsX
                        If tmpCR.ExtentsY > ce.ExtentsY Then ce.ExtentsY = tmpCR.ExtentsY
                    End If
                End If
            Next

            ZoomToExtents(ce)
        End If
    End Sub

    ''' <summary>
    ''' Return the DrawObject(s) at specified index
    ''' </summary>
    ''' <param name="index">index of the DrawObject</param>
    Public Function getDrawingObject(ByVal index As Integer) As DrawObject
        ' Same lookup as GetDrawObjectAt.
        Return DirectCast(drawObjects.Item(index), DrawObject)
    End Function

    ''' <summary>
    ''' Returns the DrawObject(s) coordinate range
    ''' </summary>
    ''' <param name="dObj">DrawObject to find coordinate range for.</param>
    ''' <returns>CoordRange</returns>
    Public Function getObjectRange(ByVal dObj As DrawObject) As CoordRange
        ' A Nothing object gives an empty CoordRange rather than throwing.
        If Not dObj Is Nothing Then
            getObjectRange = dObj.ObjectRange
        Else
            getObjectRange = New CoordRange
        End If
    End Function

    ''' <summary>
    ''' Returns the DrawObject(s) coordinate range
    ''' </summary>
    Public Function getObjectRange(ByVal index As Integer) As CoordRange
        ' TryCast yields Nothing for an item that is not a DrawObject, and the overload above
        ' turns that into an empty range; an index out of range still throws.
        Dim drwOb As DrawObject = TryCast(drawObjects.Item(index), DrawObject)
        Return getObjectRange(drwOb)
    End Function

    ''' <summary>
    ''' Zooms to the the CoorDinate range passed.
    ''' </summary>
    ''' <param name="cr">CoordRange to zoom to.</param>
    Public Sub ZoomToExtents(ByVal cr As CoordRange)
        ' Converts to CoorExtents so the margin arithmetic can change the corners.
        ZoomToExtents(New CoorExtents(cr))
    End Sub

    ''' <summary>
    ''' Zooms to the CoorExtents passed
    ''' </summary>
    ''' <param name="ce">CoorExtents to zoom to.</param>
    Public Sub ZoomToExtents(ByVal ce As CoorExtents)

        ' The box is first made square by growing its shorter side equally at both ends, then
        ' every side is pushed out by 5% of the longer side. Example: X 0..100 and Y 0..40 give
        ' deltaMax 30, so Y becomes -30..70. The margin is 5, so the final box is X -5..105, Y
        ' -35..75.
        Dim deltaX As Double = ce.ExtentsX - ce.OriginX
        Dim deltaY As Double = ce.ExtentsY - ce.OriginY
        Dim deltaMax, deltaMin As Double
        If deltaX > deltaY Then
            deltaMax = (deltaX - deltaY) / 2
            ce.OriginY = ce.OriginY - deltaMax
            ce.ExtentsY = ce.ExtentsY + deltaMax
            deltaX = deltaX * 0.05 'ZOOM_MARGIN
            ' deltaX and deltaY are reused as the margin once the box is square, so both axes get
            ' the same padding.
            deltaY = deltaX
        Else
            deltaMin = (deltaY - deltaX) / 2
            ce.OriginX = ce.OriginX - deltaMin
            ce.ExtentsX = ce.ExtentsX + deltaMin
            deltaY = deltaY * 0.05 'ZOOM_MARGIN
            deltaX = deltaY
        End If
        ce.OriginX = ce.OriginX - deltaX
        ce.OriginY = ce.OriginY - deltaY
        ce.ExtentsX = ce.ExtentsX + deltaX
        ce.ExtentsY = ce.ExtentsY + deltaY

        ' Sets the window directly without appending to viewArray, so this zoom is not added to
        ' the Previous and Next history. RedrawAll rebuilds the bitmap and Refresh repaints.
        setWindowCoords(ce.OriginX, ce.OriginY, ce.ExtentsX, ce.ExtentsY)
        RedrawAll()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Initialize Coordinate Range of all DrawObject(s), stores as original range, does setWindowCoords 
    ''' </summary>
    Public Sub InitializeCoordinates()
        ' Only objects with Show set contribute, so call this after the objects are added and
        ' their visibility is set.
        Dim crInit As New CoordRange()
        Dim crDrwObj As CoordRange
        Dim drwObj As DrawObject
        For index = 0 To drawObjects.Count - 1
            drwObj = DirectCast(drawObjects.Item(index), DrawObject)
            If drwObj.Show Then
                crDrwObj = drwObj.ObjectRange()
                ' Each visible object's range is passed to crInit.CheckRangeCoordinates to build
                ' the starting range.
                crInit.CheckRangeCoordinates(crDrwObj)
            End If
        Next
        ' origrange keeps the squared, padded range that the zoom-all button returns to, while
        ' viewArray receives crInit as accumulated, without squaring or margin.
        origrange = ExpandRangetoSquare(crInit)
        setWindowCoords(origrange.OriginX,
            origrange.OriginY,
            origrange.ExtentsX,
            origrange.ExtentsY)
        ' Ignore the returned index for now...                
        iViewNdx = viewArray.Add(crInit)
    End Sub

    ''' <summary>
    ''' Re-sets zoom window to square coordinates.
    ''' </summary>
    Private Function ExpandRangetoSquare(ByVal cr As CoordRange) As CoordRange
        ' Same squaring and 5% margin as ZoomToExtents(CoorExtents), but returned as a new
        ' CoordRange built through CheckXCoordinate and CheckYCoordinate instead of being applied
        ' to the view.
        Dim deltaX, deltaY As Double
        Dim ce As New CoorExtents(cr)
        deltaX = ce.ExtentsX - ce.OriginX
        deltaY = ce.ExtentsY - ce.OriginY
        Dim deltaMax, deltaMin As Double
        If deltaX > deltaY Then
            deltaMax = (deltaX - deltaY) / 2
            ce.OriginY = ce.OriginY - deltaMax
            ce.ExtentsY = ce.ExtentsY + deltaMax
            deltaX = deltaX * 0.05 'ZOOM_MARGIN
            deltaY = deltaX
        Else
            deltaMin = (deltaY - deltaX) / 2
            ce.OriginX = ce.OriginX - deltaMin
            ce.ExtentsX = ce.ExtentsX + deltaMin
            deltaY = deltaY * 0.05 'ZOOM_MARGIN
            deltaX = deltaY
        End If
        ce.OriginX = ce.OriginX - deltaX
        ce.OriginY = ce.OriginY - deltaY
        ce.ExtentsX = ce.ExtentsX + deltaX
        ce.ExtentsY = ce.ExtentsY + deltaY

        Dim crnew As CoordRange = New CoordRange()
        crnew.CheckXCoordinate(ce.OriginX)
        crnew.CheckYCoordinate(ce.OriginY)
        crnew.CheckXCoordinate(ce.ExtentsX)
        crnew.CheckYCoordinate(ce.ExtentsY)

        Return crnew
    End Function

    ''' <summary>
    ''' Moves to a stored view in viewArray whose index is held in iViewNdx; the Next and Previous
    ''' buttons change it before calling. A negative argument resets to the first view, and an index
    ''' past the end goes to the last one. Any failure, such as an empty viewArray, is swallowed and
    ''' leaves the view as it was.
    ''' </summary>
    Private Sub SetViewByIndex(ByVal ndx As Integer)
        Try
            If (ndx < 0) Then
                iViewNdx = 0
            ElseIf iViewNdx >= viewArray.Count Then
                iViewNdx = viewArray.Count - 1
            End If

            Dim cr As CoordRange = CType(viewArray.Item(iViewNdx), CoordRange)
            ' setWindowCoords(Double) does not append, so stepping through the history does not
            ' grow viewArray.
            setWindowCoords(cr.OriginX, cr.OriginY, cr.ExtentsX, cr.ExtentsY)
            RedrawAll()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Determines Window Coordinates based on screen Y co-ord and Y range adjacent to Screen X co-ord
    ''' </summary>
    ''' <param name="ioriginx">long  --  screen X co-ord down left of screen</param>
    ''' <param name="ioriginy">long  --  screen Y co-ord down left of screen.</param>
    ''' <param name="iextx">long  --  screen X co-ord up right of screen.</param>
    ''' <param name="iexty">long  --  screen Y co-ord up right of screen.</param>
    Public Sub setWindowCoords(ByVal ioriginx As Integer,
            ByVal ioriginy As Integer,
            ByVal iextx As Integer,
            ByVal iexty As Integer)

        ' Pixel corners are converted with the current scale, so restoreX and restoreY must run
        ' before the Double overload below replaces xShift, yShift and HeightFactor. Example: with
        ' HeightFactor 2, xShift -50 and yShift 100, pixel (100, 0) becomes world (0, 100).
        Dim wOriginX, wOriginY, wExtentsX, wExtentsY As Double

        wOriginX = restoreX(ioriginx)
        wOriginY = restoreY(ioriginy)

        wExtentsX = restoreX(iextx)
        wExtentsY = restoreY(iexty)

        ' The arguments are Doubles here, so this resolves to the Double overload rather than
        ' calling itself again.
        setWindowCoords(wOriginX, wOriginY, wExtentsX, wExtentsY)
        ' The converted corners are stored as a new history entry and become the current view.
        Dim cr As New CoordRange()
        cr.CheckXCoordinate(wOriginX)
        cr.CheckYCoordinate(wOriginY)
        cr.CheckXCoordinate(wExtentsX)
        cr.CheckYCoordinate(wExtentsY)
        iViewNdx = viewArray.Add(cr)
    End Sub

    ''' <summary>
    ''' Used to position center variables and set Zoom Range based on center point and dimensions 
    '''  of previous zoom range.
    ''' </summary>
    ''' <param name="x">Double -- X Coordinate for new Screen Center.</param>
    ''' <param name="y">Double -- Y Coordinate for new Screen Center.</param>
    Public Sub CenterOnPoint(ByVal x As Double, ByVal y As Double)
        ' Half the current visible span, so the new window keeps the same zoom level. Example: a
        ' window 0..100 centred on point (70, 20) runs from 20 to 120 horizontally.
        Dim deltaX As Double = (extentsX - originX) / 2
        Dim deltaY As Double = (extentsY - originY) / 2
        ZoomCoordinates(x - deltaX, y - deltaY, x + deltaX, y + deltaY)
        RedrawAll()
    End Sub

    ''' <summary>
    ''' Converts WindowCoords to Window Corner Int's, sets Zoom Range and saves zoom range at iViewNdx.
    ''' </summary>
    ''' <param name="wOriginX">Double -- left coordinate.</param>
    ''' <param name="wOriginY">Double -- bottom coordinate.</param>
    ''' <param name="wExtentsX">Double -- right coordinate.</param>
    ''' <param name="wExtentsY">Double -- top coordinate.</param>
    Public Sub ZoomCoordinates(ByVal wOriginX As Double, ByVal wOriginY As Double, ByVal wExtentsX As Double, ByVal wExtentsY As Double)
        ' Unlike setWindowCoords(Double), this records the requested range in viewArray and makes
        ' it current. It does not redraw, so callers follow it with RedrawAll.
        setWindowCoords(wOriginX, wOriginY, wExtentsX, wExtentsY)
        Dim cr As New CoordRange()
        cr.CheckXCoordinate(wOriginX)
        cr.CheckYCoordinate(wOriginY)
        cr.CheckXCoordinate(wExtentsX)
        cr.CheckYCoordinate(wExtentsY)
        Me.iViewNdx = viewArray.Add(cr)
    End Sub

    Public Sub setWindowCoords(ByVal wOriginX As Double, ByVal wOriginY As Double, ByVal wExtentsX As Double, ByVal wExtentsY As Double)

        ' Reads the control's current size on every call, so after a resize this or ResetScales
        ' must run again.
        wWidth = Me.Width
        wHeight = Me.Height - toolBarZoom.Height

        Dim deltaX, deltaY As Double
        deltaX = wExtentsX - wOriginX
        deltaY = wExtentsY - wOriginY

        ' Pixels per world unit along each axis, as if each axis were fitted on its own.
        WidthFactor = wWidth / deltaX
        HeightFactor = wHeight / deltaY

        ' World units per pixel. The larger ratio marks the axis that limits the zoom, and its
        ' scale is used for both axes so nothing is stretched.
        Dim deltRatioX As Double = deltaX / wWidth
        Dim deltaRatioY As Double = deltaY / wHeight

        xShift = wOriginX
        yShift = wExtentsY

        ' X is the limiting axis. Both axes take WidthFactor, extDeltaX comes out zero, and the
        ' spare height is split evenly above and below.
        If (deltRatioX > deltaRatioY) Then
            Dim extDeltaY As Double
            Dim extDeltaX As Double
            HeightFactor = WidthFactor ' Y and X need to grow proportionally in this case.

            ' NOTE: you don't need the if statements below, you can simply compare deltaY-extDeltaY and deltaX-extDeltaX;
            '       if one of them is zero then you KNOW the other one is the larger delta.  If neither is zero, then you know
            '       they are equal.
            extDeltaY = wHeight / HeightFactor - deltaY
            extDeltaX = wWidth / HeightFactor - deltaX

            originX = wOriginX - (extDeltaX / 2)
            originY = wOriginY - (extDeltaY / 2)
            extentsX = wExtentsX + (extDeltaX / 2)
            extentsY = wExtentsY + (extDeltaY / 2)

            xShift = wOriginX - (extDeltaX / 2)
            yShift = wExtentsY + (extDeltaY / 2)
        Else
            ' Y is the limiting axis, or the two tie. HeightFactor is kept and the spare width is
            ' split evenly left and right. Example: a 400 x 200 area showing 0..100 by 0..100
            ' gives HeightFactor 2 and room for 200 world units of width. extDeltaXH is then 100,
            ' so X runs -50..150 and xShift is -50.
            Dim extDeltaXH As Double = wWidth / HeightFactor - deltaX
            originX = wOriginX - (extDeltaXH / 2)
            originY = wOriginY
            extentsX = wExtentsX + (extDeltaXH / 2)
            extentsY = wExtentsY

            xShift = wOriginX - (extDeltaXH / 2)
            yShift = wExtentsY
        End If
    End Sub

    ''' <summary>
    ''' Set the scale factors of width and height.  
    ''' Required if width and height of underlying container, ie., 
    ''' the cPlane Picture may have been re-sized.
    ''' </summary>
    Public Sub ResetScales()
        ' Recomputes the factors from the stored window for a new control size without moving the
        ' window. Each axis gets its own factor here, while drawing uses HeightFactor for both.
        wWidth = Me.Width
        wHeight = Me.Height - toolBarZoom.Height
        WidthFactor = wWidth / (extentsX - originX)
        HeightFactor = wHeight / (extentsY - originY)
    End Sub

    ''' <summary>
    ''' Writes Scale Factor to Screen.
    ''' </summary>
    Public Sub ShowScales()
        ' Diagnostic dump of the current scale and window in a message box.
        Dim msgstr As String
        msgstr = "yFactor: " & HeightFactor & " iWidth: " & wWidth & " iHeight: " & wHeight
        msgstr = msgstr & vbLf & "originX: " & originX & " extentsX: " & extentsX & " originY: " & originY & " extentsY: " & extentsY

        MessageBox.Show(msgstr)
    End Sub
#End Region

#Region "Private Subroutines"
    ''' <summary>
    ''' Both axes scale by HeightFactor, the one pixels-per-unit value that setWindowCoords settles
    ''' on.
    ''' </summary>
    Private Function scaleXCoor(ByVal coord As Double) As Double
        scaleXCoor = coord * HeightFactor
    End Function

    Private Function scaleYCoor(ByVal coord As Double) As Double
        scaleYCoor = coord * HeightFactor
    End Function

    '*** Translates a physical X input to a Cartesian x
    Public Function translateX(ByVal xCoor As Double) As Single
        ' World X to pixel column: the distance from the left edge times the scale. Example: with
        ' xShift -50 and factor 2, world X 0 gives pixel 100.
        translateX = scaleXCoor(xCoor - xShift)
    End Function

    '*************************************
    ' Translates a physical y input to a Cartesian y
    ' with respect to KNOWN SCALING FACTOR.
    '************************************
    Public Function restoreX(ByVal xCoor As Double) As Double
        ' Inverse of translateX: turns a pixel column back into world X.
        restoreX = ((xCoor) / HeightFactor) + xShift
    End Function

    ''' <summary>
    ''' Pixel rows grow downward while world Y grows upward, so the offset from the top edge is
    ''' negated. Example: with yShift 100 and factor 2, world Y 0 gives row 200.
    ''' </summary>
    Public Function translateY(ByVal yCoor As Double) As Single
        Dim nCoor As Double
        nCoor = scaleYCoor(yCoor - yShift)
        translateY = -1 * nCoor
    End Function

    Public Function restoreY(ByVal yCoor As Double) As Double
        ' Inverse of translateY: row 200, with yShift 100 and factor 2, gives world Y 0.
        restoreY = -1 * (((yCoor) / HeightFactor) - yShift)
    End Function

#Region "Draw Points - CgPoint, Structure, XPoint"
    ''' <summary>
    ''' Each symbol is 10 pixels across and centred on the point's screen position, so its size does
    ''' not change with zoom.
    ''' </summary>
    Private Sub DrawStructPoint(ByVal pt As DrawPoint, ByVal stype As StructInfo.StructType)
        Dim x As Single = translateX(pt.XCoordinate)
        Dim y As Single = translateY(pt.YCoordinate)

        Dim dStyle As DisplayStyle = Nothing
        ' pointPen is replaced by a new white 1-pixel pen on each call; the Structure style, when
        ' found, overrides its colour, weight and dash.
        Me.pointPen = New Pen(Color.White, 1)
        If StyleManager.GetDisplayStyle(dStyle, moduleStyles.Styles.Structure.ToString) Then
            Me.pointPen.Color = dStyle.StyleColor
            Me.pointPen.Width = dStyle.StyleWeight
            Me.pointPen.DashStyle = dStyle.PenDashStyle
        End If

        ' Circular structures draw a circle and rectangular ones a square. Inlets draw a square
        ' with both diagonals, outlets a circle with a small X, connections a triangle and unknown
        ' types a plain X. Any other value draws nothing.
        Select Case stype
            Case StructInfo.StructType.CircStruct
                elementGraphics.DrawEllipse(pointPen, x - 5, y - 5, 10, 10)
            Case StructInfo.StructType.RectStruct
                elementGraphics.DrawLine(pointPen, x + 5, y + 5, x - 5, y + 5)
                elementGraphics.DrawLine(pointPen, x - 5, y + 5, x - 5, y - 5)
                elementGraphics.DrawLine(pointPen, x - 5, y - 5, x + 5, y - 5)
                elementGraphics.DrawLine(pointPen, x + 5, y - 5, x + 5, y + 5)
            Case StructInfo.StructType.InletStruct
                elementGraphics.DrawLine(pointPen, x + 5, y + 5, x - 5, y + 5)
                elementGraphics.DrawLine(pointPen, x - 5, y + 5, x - 5, y - 5)
                elementGraphics.DrawLine(pointPen, x - 5, y - 5, x + 5, y - 5)
                elementGraphics.DrawLine(pointPen, x + 5, y - 5, x + 5, y + 5)
                elementGraphics.DrawLine(pointPen, x + 5, y + 5, x - 5, y - 5)
                elementGraphics.DrawLine(pointPen, x + 5, y - 5, x - 5, y + 5)
            Case StructInfo.StructType.OutletStruct
                elementGraphics.DrawEllipse(pointPen, x - 5, y - 5, 10, 10)
                elementGraphics.DrawLine(pointPen, x + 3, y + 3, x - 3, y - 3)
                elementGraphics.DrawLine(pointPen, x + 3, y - 3, x - 3, y + 3)
            Case StructInfo.StructType.Connection
                elementGraphics.DrawLine(pointPen, x + 5, y + 5, x - 5, y + 5)
                elementGraphics.DrawLine(pointPen, x - 5, y + 5, x, y - 5)
                elementGraphics.DrawLine(pointPen, x, y - 5, x + 5, y + 5)
            Case StructInfo.StructType.Unknown
                elementGraphics.DrawLine(pointPen, x + 5, y + 5, x - 5, y - 5)
                elementGraphics.DrawLine(pointPen, x + 5, y - 5, x - 5, y + 5)
        End Select


    End Sub

    ' Draws symbol for CgPoint
    Private Sub DrawCgPoint(ByVal pt As DrawPoint, ByVal ptname As String)
        ' Plus-shaped marker, with the point name written 5 pixels right of it and 5 pixels below
        ' it in the style colour.
        Dim x As Single = translateX(pt.XCoordinate)
        Dim y As Single = translateY(pt.YCoordinate)
        Dim dStyle As DisplayStyle = Nothing
        Me.pointPen = New Pen(Color.White, 1)
        If StyleManager.GetDisplayStyle(dStyle, moduleStyles.Styles.CgPoint.ToString) Then
            Me.pointPen.Color = dStyle.StyleColor
            Me.pointPen.Width = dStyle.StyleWeight
            Me.pointPen.DashStyle = dStyle.PenDashStyle
        End If
        Me.pointBrush = New SolidBrush(Me.pointPen.Color)
        elementGraphics.DrawString(ptname, Me.labelFont, Me.pointBrush, x + 5, y + 5)
        elementGraphics.DrawLine(Me.pointPen, x + 5, y, x - 5, y)
        elementGraphics.DrawLine(Me.pointPen, x, y + 5, x, y - 5)
    End Sub

    ' Draws symbol for XPoint
    Private Sub DrawXPoint(ByVal pt As DrawPoint, ByVal ptname As String)
        ' Same layout as DrawCgPoint, with a diagonal X instead of a plus, styled from XPoint.
        Dim x As Single = translateX(pt.XCoordinate)
        Dim y As Single = translateY(pt.YCoordinate)
        Dim dStyle As DisplayStyle = Nothing
        Me.pointPen = New Pen(Color.White, 1)
        If StyleManager.GetDisplayStyle(dStyle, moduleStyles.Styles.XPoint.ToString) Then
            Me.pointPen.Color = dStyle.StyleColor
            Me.pointPen.Width = dStyle.StyleWeight
            Me.pointPen.DashStyle = dStyle.PenDashStyle
        End If
        Me.pointBrush = New SolidBrush(Me.pointPen.Color)
        elementGraphics.DrawString(ptname, Me.labelFont, Me.pointBrush, x + 5, y + 5)
        elementGraphics.DrawLine(Me.pointPen, x - 5, y - 5, x + 5, y + 5)
        elementGraphics.DrawLine(Me.pointPen, x - 5, y + 5, x + 5, y - 5)
    End Sub

    ' Draws symbol for  CgMonument
    Private Sub DrawCgMonument(ByVal pt As DrawPoint, ByVal ptname As String)
        ' Plus inside a 10-pixel circle, styled from Monument.
        Dim x As Single = translateX(pt.XCoordinate)
        Dim y As Single = translateY(pt.YCoordinate)
        Dim dStyle As DisplayStyle = Nothing
        Me.pointPen = New Pen(Color.White, 1)
        If StyleManager.GetDisplayStyle(dStyle, moduleStyles.Styles.Monument.ToString) Then
            Me.pointPen.Color = dStyle.StyleColor
            Me.pointPen.Width = dStyle.StyleWeight
            Me.pointPen.DashStyle = dStyle.PenDashStyle
        End If
        Me.pointBrush = New SolidBrush(Me.pointPen.Color)
        elementGraphics.DrawString(ptname, Me.labelFont, Me.pointBrush, x + 5, y + 5)
        elementGraphics.DrawLine(Me.pointPen, x + 5, y, x - 5, y)
        elementGraphics.DrawLine(Me.pointPen, x, y + 5, x, y - 5)
        elementGraphics.DrawEllipse(Me.pointPen, x - 5, y - 5, 10, 10)
    End Sub

#End Region

#Region "Draw Lines - Note All Lines are DrawBeziers"
    ''' <summary>
    ''' Draws with currentPen, which DrawAnObject styled for the owning object.
    ''' </summary>
    Private Sub DrawLine(ByVal st As DrawPoint, ByVal en As DrawPoint)
        Dim endX, endY As Single
        Dim startX As Single = translateX(st.XCoordinate)
        Dim startY As Single = translateY(st.YCoordinate)
        endX = translateX(en.XCoordinate)
        endY = translateY(en.YCoordinate)
        elementGraphics.DrawLine(Me.currentPen, startX, startY, endX, endY)
    End Sub

    ''' <summary>
    ''' The colour comes from the element's elevation within its vertical extents, using the contour
    ''' colour settings. The temporary pen and brush are disposed once the line is drawn.
    ''' </summary>
    Private Sub DrawLineContour(ByVal st As DrawPoint, ByVal en As DrawPoint, ByVal vExtents As DrawingElement.Extents, ByVal elevation As Double)
        Dim endX, endY As Single
        Dim startX As Single = translateX(st.XCoordinate)
        Dim startY As Single = translateY(st.YCoordinate)
        endX = translateX(en.XCoordinate)
        endY = translateY(en.YCoordinate)
        Dim toColor As SolidBrush = getCustomColor(elevation, vExtents, False, True)
        Dim boundingPen As New Pen(toColor)
        elementGraphics.DrawLine(boundingPen, startX, startY, endX, endY)
        boundingPen.Dispose()
        toColor.Dispose()
    End Sub
#End Region

#Region "Draw Arcs - Arc and Spiral both Bezier"

    ''' <summary>
    ''' Outlines the given extents in red as a four-corner screen polygon; any exception is
    ''' swallowed.
    ''' </summary>
    Private Sub DrawPolygon(ByVal de As CoorExtents)
        Try
            Dim pts(3) As Point
            Dim brush As New System.Drawing.SolidBrush(Drawing.Color.Red)
            Dim pen As Pen

            pts(0).X = CInt(translateX(de.OriginX))
            pts(0).Y = CInt(translateY(de.OriginY))
            pts(1).X = CInt(translateX(de.OriginX))
            pts(1).Y = CInt(translateY(de.ExtentsY))
            pts(2).X = CInt(translateX(de.ExtentsX))
            pts(2).Y = CInt(translateY(de.ExtentsY))
            pts(3).X = CInt(translateX(de.ExtentsX))
            pts(3).Y = CInt(translateY(de.OriginY))
            pen = New Pen(brush)
            elementGraphics.DrawPolygon(pen, pts)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DrawFilledPolygon(ByVal pts() As Point3D, _
            ByVal elevExtents As DrawingElement.Extents, _
            ByVal slope As Double, _
            ByVal slopeExtents As DrawingElement.Extents)
        Try
            Dim drPts(2) As System.Drawing.Point
            Dim brush As SolidBrush
            Dim polyPen As Pen

            ' Elevation mode colours by the mean Z of the three vertices; for example, 100, 110
            ' and 120 give 110. Otherwise the slope is coloured with Reverse set, so intensity is
            ' measured down from the highest slope.
            If moduleMain.frmMain.RadioButtonElevation.Checked Then
                brush = getCustomColor((pts(0).Z + pts(1).Z + pts(2).Z) / 3, elevExtents, False, False)
            Else
                brush = getCustomColor(slope, slopeExtents, True, False)
            End If
            drPts(0).X = CInt(translateX(pts(0).X))
            drPts(0).Y = CInt(translateY(pts(0).Y))
            drPts(1).X = CInt(translateX(pts(1).X))
            drPts(1).Y = CInt(translateY(pts(1).Y))
            drPts(2).X = CInt(translateX(pts(2).X))
            drPts(2).Y = CInt(translateY(pts(2).Y))

            ' polyPen ends up as the pen for the slope arrow. When faces are filled it takes the
            ' Vector style, or stays white if that style is missing; otherwise it is a pen in the
            ' face colour.
            polyPen = New Pen(Color.White, 1)

            If moduleMain.frmMain.CheckBoxFillPolygons.Checked Then
                elementGraphics.FillPolygon(brush, drPts)
                Dim dStyle As DisplayStyle = Nothing
                If StyleManager.GetDisplayStyle(dStyle, moduleStyles.Styles.Vector.ToString) Then
                    polyPen.Color = dStyle.StyleColor
                    polyPen.Width = dStyle.StyleWeight
                    polyPen.DashStyle = dStyle.PenDashStyle
                End If
            Else
                polyPen = New Pen(brush)
            End If

            ' The outline is always drawn in the face colour, over the fill when there is one.
            elementGraphics.DrawPolygon(New Pen(brush), drPts)
            If moduleMain.frmMain.CheckBoxShowSlopeVectors.Checked Then
                Dim ptsf(2) As PointF

                ptsf(0) = New PointF(pts(0).X, pts(0).Y)
                ptsf(1) = New PointF(pts(1).X, pts(1).Y)
                ptsf(2) = New PointF(pts(2).X, pts(2).Y)

                ' The arrow length comes from the triangle in world units and is converted to
                ' pixels inside getArrowLength. The arrow starts at the screen position of the
                ' triangle's centroid.
                Dim arrowLength As Double = getArrowLength(ptsf)

                Dim arrowCenter As New Point(CInt(translateX(AverageX(pts))), CInt(translateY(AverageY(pts))))

                Dim arrowEndPoint As Point = getSlopeArrowEndPoint(pts, arrowCenter, arrowLength)
                ' A flat face makes getSlopeArrowEndPoint return the empty Point, which
                ' DrawLineWithCircle treats as having no end point, so nothing is drawn. Errors
                ' anywhere in this method are swallowed, so a failing face does not stop the faces
                ' drawn after it.
                DrawLineWithCircle(elementGraphics, arrowCenter, arrowEndPoint, polyPen, 5)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Cubic Bézier from start to end, with the element's two stored points as control points.
    ''' </summary>
    Public Sub DrawSpiral(ByVal st As DrawPoint, ByVal ce1 As DrawPoint, ByVal ce2 As DrawPoint, ByVal en As DrawPoint)
        Dim startX As Single = translateX(st.XCoordinate)
        Dim startY As Single = translateY(st.YCoordinate)
        Dim c1x As Single = translateX(ce1.XCoordinate)
        Dim c1y As Single = translateY(ce1.YCoordinate)
        Dim c2x As Single = translateX(ce2.XCoordinate)
        Dim c2y As Single = translateY(ce2.YCoordinate)
        Dim endX As Single = translateX(en.XCoordinate)
        Dim endY As Single = translateY(en.YCoordinate)
        elementGraphics.DrawBezier(Me.currentPen, startX, startY, c1x, c1y, c2x, c2y, endX, endY)
    End Sub

    ''' <summary>
    ''' GDI+ DrawCurve draws a cardinal spline through all three points, with default tension 0.5,
    ''' so the curve passes through the middle point rather than being pulled toward it.
    ''' </summary>
    Public Sub DrawCurve(ByVal StartPoint As DrawPoint, ByVal CenterPoint As DrawPoint, ByVal EndPoint As DrawPoint)
        Dim pts(2) As Point
        pts(0).X = CInt(translateX(StartPoint.XCoordinate))
        pts(0).Y = CInt(translateY(StartPoint.YCoordinate))
        pts(1).X = CInt(translateX(CenterPoint.XCoordinate))
        pts(1).Y = CInt(translateY(CenterPoint.YCoordinate))
        pts(2).X = CInt(translateX(EndPoint.XCoordinate))
        pts(2).Y = CInt(translateY(EndPoint.YCoordinate))
        elementGraphics.DrawCurve(Me.currentPen, pts)
    End Sub

    ''' <summary>
    ''' Points are translated to the screen and padded so their count is one more than a multiple of
    ''' three. Such a count is kept as it is; a multiple of three gets the first point repeated; any
    ''' other count gets both the first and the last point repeated. Example: 6 points become 7, and
    ''' 5 points also become 7.
    ''' </summary>
    Public Sub DrawCurves(ByVal dpts() As PointF)
        Dim ptnum As Integer = dpts.Count
        Dim i, j, k As Integer
        Dim pts() As PointF
        If ptnum Mod 3 = 1 Then
            ReDim pts(ptnum - 1)
            For i = 0 To ptnum - 1
                pts(i).X = translateX(dpts(i).X)
                pts(i).Y = translateY(dpts(i).Y)
            Next
        ElseIf ptnum Mod 3 = 0 Then
            ReDim pts(ptnum)
            pts(0).X = translateX(dpts(0).X)
            pts(0).Y = translateY(dpts(0).Y)
            For j = 0 To ptnum - 1
                pts(j + 1).X = translateX(dpts(j).X)
                pts(j + 1).Y = translateY(dpts(j).Y)
            Next j
        Else
            ReDim pts(ptnum + 1)
            pts(0).X = translateX(dpts(0).X)
            pts(0).Y = translateY(dpts(0).Y)
            For k = 0 To ptnum - 1
                pts(k + 1).X = translateX(dpts(k).X)
                pts(k + 1).Y = translateY(dpts(k).Y)
            Next k
            pts(ptnum + 1).X = translateX(dpts(ptnum - 1).X)
            pts(ptnum + 1).Y = translateY(dpts(ptnum - 1).Y)
        End If
        ' Tension 1/2 gives the same cardinal spline that DrawCurve uses by default.
        elementGraphics.DrawCurve(Me.currentPen, pts, 1 / 2)
    End Sub

    ' NOTE: dRadius is a Real World Distance
    '       We need to Calculate Screen Distance Here!!!!!
    '        
    Public Sub DrawArc(ByVal st As DrawPoint, ByVal cen As DrawPoint, ByVal en As DrawPoint, ByVal dRadius As Double, ByVal bIsCW As Boolean)
        ' Draws an arc of a circle around its centre. The start and end bearings come from
        ' calcAngle and are converted to GDI+ angles.
        Try
            Dim nStartX, nStartY, nCenterX, nCenterY, nEndX, nEndY As Double
            Dim sStartAngle, sEndAngle, sSweepAngle, dRScreenRad As Double
            Dim sSquareDia As Double
            Dim lStartQuad, lEndQuad As Integer
            Dim XPos, YPos, nXORG, nYORG As Double

            nStartX = st.XCoordinate
            nStartY = st.YCoordinate
            nEndX = en.XCoordinate
            nEndY = en.YCoordinate
            nCenterX = cen.XCoordinate
            nCenterY = cen.YCoordinate

            ' The centre is converted to the screen, and the radius is scaled by HeightFactor to
            ' pixels. The bounding square's top-left corner sits one radius up and left of the
            ' centre.
            nYORG = translateY(nCenterY)
            nXORG = translateX(nCenterX)

            dRScreenRad = dRadius * HeightFactor
            XPos = nXORG - dRScreenRad
            YPos = nYORG - dRScreenRad

            sSquareDia = dRScreenRad * 2

            sSquareDia = dRScreenRad * 2

            ' Calculate Start Angle 
            sStartAngle = calcAngle(nCenterX, nCenterY, nStartX, nStartY)
            ' Calculate End Angle 
            sEndAngle = calcAngle(nCenterX, nCenterY, nEndX, nEndY)
            lStartQuad = GetQuadrant(sStartAngle)
            lEndQuad = GetQuadrant(sEndAngle)

            ' GDI+ sweeps clockwise on screen for a positive angle, so a clockwise arc starts at
            ' its start bearing. A counter-clockwise arc is drawn as the clockwise arc from its
            ' end back to its start, and CalculateSweep returns that clockwise sweep in both
            ' cases.
            sSweepAngle = CalculateSweep(sStartAngle, sEndAngle, bIsCW)

            Dim sangle, eangle As Single
            ' Example: bearing 45 becomes 315, which is up and to the right on screen.
            sangle = TransposeAngle(sStartAngle)
            eangle = TransposeAngle(sEndAngle)
            If bIsCW Then
                elementGraphics.DrawArc(Me.currentPen, CType(XPos, Single), CType(YPos, Single), CType(sSquareDia, Single), CType(sSquareDia, Single), sangle, CSng(sSweepAngle))
            Else
                elementGraphics.DrawArc(Me.currentPen, CType(XPos, Single), CType(YPos, Single), CType(sSquareDia, Single), CType(sSquareDia, Single), eangle, CSng(sSweepAngle))
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the radius of the triangle's inscribed circle, sqrt((s-a)(s-b)(s-c)/s) with s the
    ''' semiperimeter, converted to pixels and cut to three quarters so the arrow fits inside the
    ''' face. Example: sides 3, 4 and 5 give s 6 and radius 1, so at scale 2 the arrow is 1.5
    ''' pixels. A triangle with zero perimeter returns 1.
    ''' </summary>
    Private Function getArrowLength(ByVal pts() As PointF) As Double
        Dim side1, side2, side3 As Double
        side1 = getLength(pts(0), pts(1))
        side2 = getLength(pts(1), pts(2))
        side3 = getLength(pts(2), pts(0))
        Dim area, s As Double
        s = (side1 + side2 + side3) / 2
        If s = 0 Then Return 1
        area = (s - side1) * (s - side2) * (s - side3) / s
        area = area ^ 0.5
        area = scaleXCoor(area)
        Return area * 0.75
    End Function

    Private Function getLength(ByVal pt1 As PointF, ByVal pt2 As PointF) As Double
        Dim h As Double = 0
        h = (pt2.X - pt1.X) ^ 2 + (pt2.Y - pt1.Y) ^ 2
        h = h ^ 0.5
        Return h
    End Function

    ''' <summary>
    ''' Keeps pts(0) first and orders the other two by their bearing from the leftmost vertex,
    ''' measured clockwise from +Y, larger bearing first. That order fixes the sign of the normal in
    ''' getSlopeArrowEndPoint. A tie for leftmost goes to the later vertex.
    ''' </summary>
    Private Function SortPointsCounterClockwise(ByVal pts() As Point3D) As Point3D()
        Dim radstart As Point3D = pts(0)
        If pts(1).X <= radstart.X Then radstart = pts(1)
        If pts(2).X <= radstart.X Then radstart = pts(2)
        Dim atan1, atan2 As Double
        atan1 = Math.Atan2((pts(1).Y - radstart.Y), (pts(1).X - radstart.X))
        atan2 = Math.Atan2((pts(2).Y - radstart.Y), (pts(2).X - radstart.X))
        atan1 = Math.PI / 2 - atan1
        atan2 = Math.PI / 2 - atan2
        Dim sortedpts(2) As Point3D
        sortedpts(0) = pts(0)

        If atan1 >= atan2 Then
            sortedpts(1) = pts(1)
            sortedpts(2) = pts(2)
        Else
            sortedpts(1) = pts(2)
            sortedpts(2) = pts(1)
        End If
        Return sortedpts
    End Function

    ''' <summary>
    ''' True when the lowest-Z vertex is at or to the right of the arrow centre on screen, so
    ''' horizontal arrows point toward the low side.
    ''' </summary>
    Private Function isRight(ByVal cPt As Drawing.Point, ByVal pts() As Point3D) As Boolean
        Dim hPt As Point3D = New Point3D(pts(0).X, pts(0).Y, pts(0).Z)
        If pts(1).Z < hPt.Z Then hPt = New Point3D(pts(1).X, pts(1).Y, pts(1).Z)
        If pts(2).Z < hPt.Z Then hPt = New Point3D(pts(2).X, pts(2).Y, pts(2).Z)
        If translateX(hPt.X) < cPt.X Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' True when the lowest-Z vertex is at or above the centre on screen, meaning a smaller pixel
    ''' row, so vertical arrows point toward the low side.
    ''' </summary>
    Private Function isUp(ByVal cPt As Drawing.Point, ByVal pts() As Point3D) As Boolean
        Dim hPt As Point3D = New Point3D(pts(0).X, pts(0).Y, pts(0).Z)
        If pts(1).Z < hPt.Z Then hPt = New Point3D(pts(1).X, pts(1).Y, pts(1).Z)
        If pts(2).Z < hPt.Z Then hPt = New Point3D(pts(2).X, pts(2).Y, pts(2).Z)
        If translateY(hPt.Y) > cPt.Y Then
            Return False
        Else
            Return True
        End If

    End Function
    ' Centerpoint of triangle is cenPt in this version.
    Private Function getSlopeArrowEndPoint(ByVal pt1s() As Point3D, ByVal cPt As Drawing.Point, ByVal length As Double) As Drawing.Point
        'just calculates the angle of the slope of the plane. It should be called angle.
        Dim dx, dy, dz, A, B, C As Double
        ' Edge vectors from the first sorted vertex give the X and Y parts of the face normal.
        ' (nx, ny) is the horizontal direction of the slope, and ns is the ratio that sets the
        ' arrow's angle.
        Dim pts() As Point3D = SortPointsCounterClockwise(pt1s)
        dx = pts(1).X - pts(0).X
        dy = pts(1).Y - pts(0).Y
        dz = pts(1).Z - pts(0).Z
        A = pts(2).X - pts(0).X
        B = pts(2).Y - pts(0).Y
        C = pts(2).Z - pts(0).Z

        '
        ' n = (y2-y1)(z3-z1) - (z2-z1)(y3-y1) i + (z2-z1)(x3-x1) - (x2-x1)(z3-z1) j + (x2-x1)(y3-y1) - (y2-y1)(x3-x1) k
        ' dx=x2-x1    dy=y2-y1     dz=z2-z1
        ' A = x3-x1   B=y3-y1    C=z3-z1
        ' n = 2 *(dycz-dzcy)i + (dzcx-dxcz)j + (dxcy-dycx)k
        '  dy*C - dz*B * i +  dz*A - dx*C  * j +  dx*B - dy*A * k
        Dim ns As Double
        Dim nx As Double = (dy * C) - (dz * B)
        Dim ny As Double = (dz * A) - (dx * C)
        ' Double division does not throw: ns is Infinity when ny is 0 and NaN when both are 0.
        ' Those cases are handled by the first branches before ns is compared.
        ns = Math.Abs(nx / ny)

        ' Return Value - Arrow end point
        Dim arrowEndPoint As New Drawing.Point(cPt.X, cPt.Y)

        ' Flat face: returning the empty Point makes DrawLineWithCircle draw nothing.
        If nx = 0 And ny = 0 Then 'triangle has no slope. (z1=z2=z3) 
            Dim pt As New Drawing.Point
            Return pt
        ElseIf ny = 0 Then 'direction is horizontal (either left or right)
            ' Horizontal slope: the arrow runs length pixels left or right, toward the lowest
            ' vertex, as isRight decides.
            Dim dirRight As Boolean = True
            If isRight(cPt, pts) = True Then
                arrowEndPoint.X = CInt(arrowEndPoint.X + length)
            Else
                arrowEndPoint.X = CInt(arrowEndPoint.X - length)
            End If
            Return arrowEndPoint
        ElseIf nx = 0 Then 'direction is up or down
            ' Vertical slope: the screen row shrinks going up, so an upward arrow subtracts
            ' length.
            Dim dirVertical As Boolean = True
            If isUp(cPt, pts) = True Then
                arrowEndPoint.Y = CInt(arrowEndPoint.Y - length)
            Else
                arrowEndPoint.Y = CInt(arrowEndPoint.Y + length)
            End If
            Return arrowEndPoint
        ElseIf ns = 1 Then 'odd point is either up or lower than other two points.
            ' Exactly diagonal slope: each leg is length divided by the square root of 2, so
            ' length 10 gives about 7.07, which CInt rounds to 7. The arrow heads away from the
            ' odd vertex when it is the high one and toward it when it is the low one. The odd
            ' vertex's screen quadrant around the centre picks the diagonal.
            Dim highPoint As Boolean = False
            Dim op As Point3D = FindOddPoint(pts, highPoint)
            Dim cSide As Double = (length ^ 2 / 2) ^ 0.5
            If translateX(op.X) < cPt.X Then
                If translateY(op.Y) < cPt.Y Then
                    If highPoint = True Then
                        arrowEndPoint.X = CInt(arrowEndPoint.X + cSide)
                        arrowEndPoint.Y = CInt(arrowEndPoint.Y + cSide)
                    Else
                        arrowEndPoint.X = CInt(arrowEndPoint.X - cSide)
                        arrowEndPoint.Y = CInt(arrowEndPoint.Y - cSide)
                    End If
                Else 'Right top quadrant
                    If highPoint = True Then
                        arrowEndPoint.X = CInt(arrowEndPoint.X + cSide)
                        arrowEndPoint.Y = CInt(arrowEndPoint.Y - cSide)
                    Else
                        arrowEndPoint.X = CInt(arrowEndPoint.X - cSide)
                        arrowEndPoint.Y = CInt(arrowEndPoint.Y + cSide)
                    End If
                End If
            Else
                If translateY(op.Y) > cPt.Y Then  'left bottom quadrant
                    If highPoint = True Then
                        arrowEndPoint.X = CInt(arrowEndPoint.X - cSide)
                        arrowEndPoint.Y = CInt(arrowEndPoint.Y - cSide)
                    Else
                        arrowEndPoint.X = CInt(arrowEndPoint.X + cSide)
                        arrowEndPoint.Y = CInt(arrowEndPoint.Y + cSide)
                    End If
                Else 'Left top quadrant 
                    If highPoint = True Then
                        arrowEndPoint.X = CInt(arrowEndPoint.X - cSide)
                        arrowEndPoint.Y = CInt(arrowEndPoint.Y + cSide)
                    Else
                        arrowEndPoint.X = CInt(arrowEndPoint.X + cSide)
                        arrowEndPoint.Y = CInt(arrowEndPoint.Y - cSide)
                    End If

                End If
            End If
            Return arrowEndPoint
        Else
            ' General case: both legs start at length divided by the square root of 2, and the leg
            ' of the smaller normal component is scaled by ns or 1/ns. X moves with the sign of nx
            ' and world Y with the sign of ny, so on screen the row decreases when ny is positive.
            ' Example: nx 1 and ny 2 give ns 0.5, legs of about 3.5 and 7.07, and an arrow
            ' pointing right and up.
            Dim cside2 As Double = (length ^ 2 / 2) ^ 0.5
            Dim cside3 As Double = (length ^ 2 / 2) ^ 0.5
            If ns < 1 Then
                cside2 = cside2 * ns
            Else
                cside3 = cside3 * (1 / ns)
            End If
            If nx > 0 And ny > 0 Then
                'Go right and down
                arrowEndPoint.X = CInt(arrowEndPoint.X + cside2)
                arrowEndPoint.Y = CInt(arrowEndPoint.Y - cside3)
            End If
            If nx > 0 And ny < 0 Then
                'Go right and up
                arrowEndPoint.X = CInt(arrowEndPoint.X + cside2)
                arrowEndPoint.Y = CInt(arrowEndPoint.Y + cside3)
            End If
            If nx < 0 And ny < 0 Then
                ' Go left and up
                arrowEndPoint.X = CInt(arrowEndPoint.X - cside2)
                arrowEndPoint.Y = CInt(arrowEndPoint.Y + cside3)
            End If
            If nx < 0 And ny > 0 Then
                'go left and down
                arrowEndPoint.X = CInt(arrowEndPoint.X - cside2)
                arrowEndPoint.Y = CInt(arrowEndPoint.Y - cside3)
            End If
            Return arrowEndPoint
        End If

    End Function

    'At least one point will be higher and one point will be lower. This function finds the odd point.
    'if isHighPoint = true then the odd point is higher than it's far points, else it's the odd is lower
    Private Function FindOddPoint(ByVal pts() As Point3D, ByRef isHighPoint As Boolean) As Point3D
        ' When two Z values are equal, the third vertex is the odd one, and the flag says whether
        ' it sits above them. When no two Z values match, pts(0) is returned and flagged high
        ' unless it is below pts(1).
        If pts(0).Z = pts(1).Z Then
            If pts(2).Z < pts(0).Z Then
                isHighPoint = False
            Else
                isHighPoint = True
            End If
            Return pts(2)
        ElseIf pts(0).Z = pts(2).Z Then
            If pts(1).Z < pts(0).Z Then
                isHighPoint = False
            Else
                isHighPoint = True
            End If
            Return pts(1)
        Else
            If (pts(0).Z < pts(1).Z) Then
                isHighPoint = False
            Else
                isHighPoint = True
            End If
            Return pts(0)
        End If
    End Function

    ''' <summary>
    ''' Mean X of the three vertices; with AverageY it gives the centroid used for the slope arrow.
    ''' </summary>
    Private Function AverageX(ByVal pts() As Point3D) As Double
        Return (pts(0).X + pts(1).X + pts(2).X) / 3
    End Function

    'Overload for PointF and Average X and Y
    Private Function AverageX(ByVal pts() As PointF) As Double
        Return (pts(0).X + pts(1).X + pts(2).X) / 3
    End Function

    Private Function AverageY(ByVal pts() As Point3D) As Double
        Return (pts(0).Y + pts(1).Y + pts(2).Y) / 3
    End Function

    'Overload for PointF and Average X and Y
    Private Function AverageY(ByVal pts() As PointF) As Double
        Return (pts(0).Y + pts(1).Y + pts(2).Y) / 3
    End Function

    Private Function DifferX(ByVal pts() As Point3D) As Double
        Return getDelta(pts(0).X, pts(1).X, pts(2).X)
    End Function

    Private Function DifferY(ByVal pts() As Point3D) As Double
        Return getDelta(pts(0).Y, pts(1).Y, pts(2).Y)
    End Function

    Private Function DifferZ(ByVal pts() As Point3D) As Double
        Return getDelta(pts(0).Z, pts(1).Z, pts(2).Z)
    End Function

    ''' <summary>
    ''' Spread between the largest and smallest of three values; for example, 5, 2 and 9 give 7.
    ''' When all three are equal it returns 1e-11 instead of 0, so a caller dividing by it never
    ''' divides by zero.
    ''' </summary>
    Private Function getDelta(ByVal v1 As Double, ByVal v2 As Double, ByVal v3 As Double) As Double
        Dim small, big As Double
        small = v1
        big = v1
        If v2 < small Then
            small = v2
        ElseIf v2 > big Then
            big = v2
        End If
        If v3 < small Then
            small = v3
        ElseIf v3 > big Then
            big = v3
        End If
        Dim delta As Double = big - small
        If delta = 0 Then
            Return 0.00000000001
        Else
            Return big - small
        End If
    End Function

    ''' <summary>
    ''' Starts as a black brush, so any failure below returns black, such as an intensity above 1
    ''' overflowing Convert.ToByte in the grayscale path. Surfaces and contours have separate
    ''' colour-scheme radio buttons. With neither spectrum nor grayscale chosen, surfaces are white
    ''' and contours red.
    ''' </summary>
    Private Function getCustomColor(ByVal value As Double, ByVal extents As DrawingElement.Extents, ByVal Reverse As Boolean, ByVal Contours As Boolean) As SolidBrush
        Dim cBrush As New Drawing.SolidBrush(Drawing.Color.Black)
        Try
            Dim iColor As System.Drawing.Color
            Dim intensity As Double = getIntensity(value, extents, Reverse)
            If Contours = False Then
                If moduleMain.frmMain.RadioButtonSpectrumSurface.Checked = True Then
                    iColor = getRainbowColor(intensity)
                ElseIf moduleMain.frmMain.RadioButtonGrayscaleSurface.Checked = True Then
                    iColor = getGrayscaleColor(intensity)
                Else
                    iColor = Drawing.Color.White
                End If
            Else
                If moduleMain.frmMain.RadioButtonSpectrumContour.Checked = True Then
                    iColor = getRainbowColor(intensity)
                ElseIf moduleMain.frmMain.RadioButtonGrayscaleContour.Checked = True Then
                    iColor = getGrayscaleColor(intensity)
                Else
                    iColor = Drawing.Color.Red
                End If
            End If
            cBrush = New Drawing.SolidBrush(iColor)
        Catch ex As Exception
        End Try
        Return cBrush
    End Function

    ''' <summary>
    ''' Fraction of the extents range that value lies above Low, or below High when Reverse is set.
    ''' Example: with Low 100 and High 200, value 150 gives 0.5 either way, while 180 gives 0.8, or
    ''' 0.2 reversed. A zero-width range keeps the default 0.5. Abs keeps the result non-negative,
    ''' but a value outside the extents gives more than 1.
    ''' </summary>
    Private Function getIntensity(ByVal value As Double, ByVal extents As DrawingElement.Extents, ByVal Reverse As Boolean) As Double
        Dim intensity = 0.5
        Try
            Dim topVal As Double = 0
            If Reverse Then
                topVal = extents.High - value
            Else
                topVal = value - extents.Low
            End If
            Dim highLowDelta As Double = extents.High - extents.Low
            If highLowDelta <> 0 Then
                intensity = Math.Abs(topVal / highLowDelta)
            End If
        Catch ex As Exception
        End Try
        Return intensity
    End Function

    ''' <summary>
    ''' Intensity 0 is black and 1 is white. Convert.ToByte rounds, and throws OverflowException
    ''' when the product is above 255.5.
    ''' </summary>
    Private Function getGrayscaleColor(ByVal value As Double) As System.Drawing.Color
        Dim R As Double
        R = value * 255
        Dim grayValue As Integer = Convert.ToByte(R)
        Return System.Drawing.Color.FromArgb(grayValue, grayValue, grayValue)
    End Function

    ''' <summary>
    ''' Runs the hue backwards through HSL with saturation and lightness 0.5. Example: intensity 0.5
    ''' gives hue 0.5, which is sextant 3 with no fraction, so the colour is (64, 191, 191). The
    ''' return goes through ColorRGB's widening operator.
    ''' </summary>
    Private Function getRainbowColor(ByVal value As Double) As System.Drawing.Color
        Return HSL2RGB(1 - value, 0.5, 0.5)
    End Function

    ' original code in delphi dxGDI+ demo.
    Public Shared Function HSL2RGB(ByVal h As Double, ByVal sl As Double, ByVal l As Double) As ColorRGB
        ' h is a fraction of the colour circle, from 0 to 1 (1 is 0 again), and each sextant covers 60
        ' degrees. With sl and l both 0.5, v is 0.75 and m is 0.25, so hue 0 gives (191, 64, 64).
        Dim v As Double
        Dim r, g, b As Double
        r = l   ' default to gray
        g = l
        b = l
        v = If((l <= 0.5), (l * (1.0 + sl)), (l + sl - l * sl))
        If v > 0 Then
            Dim m As Double
            Dim sv As Double
            Dim sextant As Integer
            Dim fract, vsf, mid1, mid2 As Double
            m = l + l - v
            sv = (v - m) / v
            h *= 6.0
            ' Fix truncates toward zero, so a negative h gives a negative sextant that matches no
            ' case, and the colour stays the gray set from l. Hue 1 gives sextant 6, which is
            ' handled like 0.
            sextant = CInt(Fix(h))
            fract = h - sextant
            ' Within a sextant one channel ramps: mid1 rises from m to v and mid2 falls from v to
            ' m as fract goes from 0 to 1.
            vsf = v * sv * fract
            mid1 = m + vsf
            mid2 = v - vsf
            Select Case (sextant)
                Case 0, 6
                    r = v
                    g = mid1
                    b = m
                Case 1
                    r = mid2
                    g = v
                    b = m
                Case 2
                    r = m
                    g = v
                    b = mid1
                Case 3
                    r = m
                    g = mid2
                    b = v
                Case 4
                    r = mid1
                    g = m
                    b = v
                Case 5
                    r = v
                    g = m
                    b = mid2
            End Select
        End If
        Dim rgbColor As New ColorRGB
        ' Convert.ToByte rounds to the nearest value, so 0.75 * 255 = 191.25 gives 191.
        rgbColor.R = Convert.ToByte(r * 255)
        rgbColor.G = Convert.ToByte(g * 255)
        rgbColor.B = Convert.ToByte(b * 255)
        Return rgbColor
    End Function

    ''' <summary>
    ''' Clockwise sweep in degrees between two bearings: from start to end for a clockwise arc, and
    ''' from end to start for a counter-clockwise one, matching how DrawArc picks its starting
    ''' angle. Example: clockwise from 300 to 30 gives 90, and counter-clockwise from 90 to 0 gives
    ''' 90. Equal angles give 0. bIsCW is a Double here, and any non-zero value means clockwise.
    ''' </summary>
    Private Function CalculateSweep(ByVal startA As Double, ByVal endA As Double, ByVal bIsCW As Double) As Double
        If startA = endA Then Return 0
        Dim nDiff As Double = Math.Abs(startA - endA)
        If bIsCW Then
            If endA < startA Then
                Return 360 - nDiff
            Else
                Return nDiff
            End If
        Else
            If endA > startA Then
                Return 360 - nDiff
            Else
                Return nDiff
            End If
        End If

    End Function

    ''' <summary>
    ''' Signed sweep: positive for clockwise, and negative in one counter-clockwise case that wraps
    ''' past 0. Example: clockwise from 45 to 300 gives 105.
    ''' </summary>
    Private Function CalculateSweep1(ByVal startA As Double, ByVal endA As Double, ByVal bIsCW As Double) As Double
        If startA = endA Then Return 0
        If bIsCW Then
            If startA < 90 AndAlso endA > 180 Then
                Dim d As Double = 360 - endA
                Return startA + d
            ElseIf startA >= 90 AndAlso endA > 180 Then
                Dim d As Double = 360 - endA
                Return startA - d
            Else
                Return startA - endA
            End If
        Else
            If startA < 90 AndAlso endA > 180 Then
                Dim d As Double = 360 - endA
                Return startA + d
            ElseIf startA > 180 AndAlso endA < 90 Then
                Dim d As Double = 360 - startA
                Return -1 * (endA + d)
            Else
                Return startA - endA
            End If
        End If
    End Function

    ''' <summary>
    ''' Converts a bearing, measured clockwise from north, to a GDI+ angle, measured clockwise from
    ''' the positive screen X axis, by subtracting 90 and wrapping into 0 to 360. Example: 45 gives
    ''' 315, and 180 gives 90, which points straight down on screen.
    ''' </summary>
    Private Function TransposeAngle(ByVal angle As Double) As Single
        If angle < 90 Then
            Return 360 + angle - 90
        Else
            Return angle - 90
        End If

    End Function

    ''' <summary>
    ''' For a counter-clockwise angle from +X, 360 minus it gives the clockwise GDI+ angle; for
    ''' example, 45 gives 315.
    ''' </summary>
    Private Function TransposeAngle1(ByVal angle As Double) As Single
        Return 360 - angle
    End Function

    ''' <summary>
    ''' Boundaries belong to the lower quadrant: 90 gives 1, 180 gives 2 and 270 gives 3.
    ''' </summary>
    Private Function GetQuadrant(ByVal angle As Double) As Integer
        If angle <= 180 Then
            If angle <= 90 Then  ' NE Quadrant 
                Return 1
            Else  ' SE Quadrant 
                Return 2
            End If
        Else
            If angle <= 270 Then ' SW Quadrant 
                Return 3
            Else          ' NW Quadrant 
                Return 4
            End If
        End If
    End Function

    ''' <summary>
    ''' Bearing in degrees from the first point to the second, measured clockwise from +Y and in the
    ''' range 0 to 360. Example offsets: (1, 1) gives 45, (1, -1) gives 135, (-1, -1) gives 225 and
    ''' (-1, 1) gives 315. A purely horizontal offset goes through Atan of an infinite ratio, so (1,
    ''' 0) gives 90 and (-1, 0) gives 270. Straight up gives 0; straight down, and identical points,
    ''' give 180.
    ''' </summary>
    Private Function calcAngle(ByVal xO As Double, ByVal yO As Double, ByVal xE As Double, ByVal yE As Double) As Double
        ' Calculate the Slope
        Dim DistInX As Double = xE - xO
        Dim DistInY As Double = yE - yO
        Dim Theta As Double = 0
        ' Determine Quadrant of Slope
        If DistInX <> 0 Then
            If DistInX > 0 AndAlso DistInY >= 0 Then 'Need >= or zero messes up, go off end of quadrant, notice in 3rd if statement its > only
                ' NE Quadrant
                'This slope occures in the NE quadrant, therefore return value
                Theta = Math.Atan(DistInX / DistInY)
            ElseIf DistInX < 0 AndAlso DistInY >= 0 Then
                ' SE Quadrant
                Theta = (2 * Math.PI) + Math.Atan(DistInX / DistInY)
            ElseIf DistInX < 0 AndAlso DistInY < 0 Then
                ' SW Quadrant
                Theta = Math.Atan(DistInX / DistInY) + Math.PI
            ElseIf DistInX > 0 AndAlso DistInY < 0 Then
                ' NW Quadrant
                Theta = Math.Abs((Math.Atan(DistInY / DistInX))) + Math.PI / 2
            End If
        ElseIf DistInY > 0 Then
            Theta = 0
            'Line is vertical & Not Below
        Else
            Theta = Math.PI
            'Line is vertical & Below
        End If
        ' Return result converted to degrees
        Return Theta * (180 / Math.PI)
    End Function

    'calculates angle and returns in degrees.
    Private Function calcAngle1(ByVal xO As Double, ByVal yO As Double, ByVal xE As Double, ByVal yE As Double) As Double
        ' Standard counter-clockwise angle from +X in degrees, 0 to 360. Example offsets: (1, 1)
        ' gives 45, (-1, 1) gives 135 and (1, -1) gives 315. Straight up gives 90; straight down,
        ' or zero length, gives 270.
        Dim Theta As Double
        Dim DistInX, DistInY As Double
        Const RADIANS_TO_DEGREES As Double = 180 / Math.PI
        DistInX = xE - xO
        DistInY = yE - yO

        Theta = 0
        If DistInX <> 0 Then
            If DistInX > 0 AndAlso DistInY >= 0 Then
                ' NE Quadrant
                Theta = Math.Atan(DistInY / DistInX)
            ElseIf DistInX < 0 AndAlso DistInY >= 0 Then
                ' SE Quadrant
                Theta = Math.Atan(DistInY / DistInX) + Math.PI
            ElseIf DistInX < 0 AndAlso DistInY < 0 Then
                ' SW Quadrant
                Theta = Math.Atan(DistInY / DistInX) + Math.PI
            ElseIf DistInX > 0 AndAlso DistInY < 0 Then
                ' NW Quadrant
                Theta = Math.Atan(DistInY / DistInX) + (2 * Math.PI)
            End If
        ElseIf DistInY > 0 Then
            Theta = Math.PI / 2
        Else
            Theta = 3 * Math.PI / 2
        End If
        Return Theta * RADIANS_TO_DEGREES
    End Function

    ''' <summary>
    ''' Distance between the points in pixels; for example, (0, 0) to (3, 4) is 5 world units, or 10
    ''' pixels at scale 2.
    ''' </summary>
    Private Function calcRadius(ByVal xO As Double, ByVal yO As Double, ByVal xE As Double, ByVal yE As Double) As Single
        Dim DistInX, DistInY, tempRadius, retRadius As Double

        DistInX = xE - xO
        DistInY = yE - yO
        tempRadius = Math.Sqrt(Math.Pow(DistInX, 2) + Math.Pow(DistInY, 2))
        retRadius = Math.Abs(tempRadius) * HeightFactor
        Return retRadius
    End Function
#End Region

#Region "Create Polygons - ZoomRectangle"
    ''' <summary>
    ''' Turns the drag from the press point to the pointer into a rectangle with non-negative size.
    ''' Example: a press at (100, 80) with the pointer at (60, 50) gives x 60, y 50, width 40 and
    ''' height 30.
    ''' </summary>
    Private Function GetZoomRectangle() As Rectangle
        Dim rect As Rectangle
        Try
            Dim dx As Integer
            Dim dy As Integer
            dx = mousex - mouseox
            dy = mousey - mouseoy
            If dx < 0 Then
                If dy < 0 Then
                    rect = New Rectangle(mouseox + dx, mouseoy + dy, Math.Abs(dx), Math.Abs(dy))
                Else  ' dy >= 0
                    rect = New Rectangle(mouseox + dx, mouseoy, Math.Abs(dx), dy)
                End If
            ElseIf dy < 0 Then  ' dx >=0
                rect = New Rectangle(mouseox, mouseoy + dy, dx, Math.Abs(dy))
            Else  ' dx>=0, dy>=0
                rect = New Rectangle(mouseox, mouseoy, dx, dy)
            End If
            Return rect
        Catch
            ' Make sure it doesn't crash.
            Dim rect1 As New Rectangle(0, 0, 100, 100)
            Return rect1
        End Try
    End Function

    ''' <summary>
    ''' Returns the drag box as {left, top, right, bottom} in pixels, with the smaller value first
    ''' on each axis.
    ''' </summary>
    Private Function getRectanglePoints() As Integer()
        Dim pnts(3) As Integer
        If mouseox < mousex Then
            pnts(0) = mouseox
            pnts(2) = mousex
        Else
            pnts(0) = mousex
            pnts(2) = mouseox
        End If
        If mouseoy < mousey Then
            pnts(1) = mouseoy
            pnts(3) = mousey
        Else
            pnts(1) = mousey
            pnts(3) = mouseoy
        End If
        Return pnts
    End Function

#End Region

#End Region

#Region "Public Subs and Functions"

    ''' <summary>
    ''' Returns the number of DrawObjects that have been added to the plane.
    ''' </summary>
    ''' <returns>int -- number of items added.</returns>
    Public Function ObjectCount() As Integer
        ' Counts every added object, visible or not.
        Return drawObjects.Count
    End Function

    ''' <summary>
    ''' Clears the Graphic Screen of all objects.
    ''' Redraw all DrawObjects, GRIDs, Sub-windows etc.
    ''' </summary>
    Public Sub RedrawAll()
        ' Rebuilding the bitmap from scratch discards anything drawn into it earlier, including
        ' highlights, before the visible objects are drawn again.
        ClearAll()
        DrawAllObjects()
        'This tell those objects that are visible to redraw themselves.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Draws all visible drawObjects
    ''' </summary>
    Private Sub DrawAllObjects()
        'first have to draw the grid background.
        Try
            Dim drwObj As DrawObject
            ' The grid goes into the bitmap first, so objects are drawn over it.
            DrawGrid()

            Dim objectList As ArrayList = drawObjects
            ' A non-empty cross-section list replaces the main list entirely for drawing.
            If CrossSectionObjects.Count > 0 Then
                objectList = CrossSectionObjects
            End If

            'Draw all the objects
            For Each drwObj In objectList
                If drwObj.Show = True Then
                    DrawAnObject(drwObj)
                End If
            Next
            If Not moduleMain.frmMain Is Nothing Then moduleMain.frmMain.ToolStripStatusLabel1.Text = "Ready"
        Catch ex As OverflowException
            ' An overflow during drawing, as from coordinate conversion at extreme zoom, is
            ' reported once as "Zoom Error" with a beep. While that status is shown, further
            ' overflows stay silent, and the next successful draw sets "Ready" again. Without a
            ' main form the overflow is logged instead.
            If moduleMain.frmMain Is Nothing Then
                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
            ElseIf Not (moduleMain.frmMain.ToolStripStatusLabel1.Text = "Zoom Error") Then
                Beep()
                moduleMain.frmMain.ToolStripStatusLabel1.Text = "Zoom Error"
            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' The default CgPoint style means "use the object's own GeomType": its trimmed name with
    ''' spaces turned into underscores is looked up, so " My Type " becomes "My_Type". Any other
    ''' style, such as Highlight, is looked up by its own name. If no style is found, currentPen
    ''' keeps whatever the previous object set.
    ''' </summary>
    Private Sub DrawAnObject(ByVal dObject As DrawObject, Optional ByVal style As moduleStyles.Styles = moduleStyles.Styles.CgPoint)
        ' Draws All the drawing elements for the DrawObject.
        ' Sets new color for this object.
        Dim dStyle As DisplayStyle = Nothing
        Dim styleName As String
        If style = moduleStyles.Styles.CgPoint Then
            styleName = Trim(dObject.GeomType).Replace(" ", "_")
        Else
            styleName = style.ToString
        End If
        If StyleManager.GetDisplayStyle(dStyle, styleName) Then
            'Sets Pen properties from the Style passed at index
            currentPen.Color = dStyle.StyleColor
            currentPen.Width = dStyle.StyleWeight
            currentPen.DashStyle = dStyle.PenDashStyle
        End If
        ' Elements are drawn in the object's enumeration order, so later elements cover earlier
        ' ones.
        Dim ndx As IEnumerator = dObject.GetElementEnumerator()
        Do While ndx.MoveNext()
            Dim de As DrawingElement = CType(ndx.Current, DrawingElement)
            DrawAnElement(de)
        Loop
    End Sub

    Private Sub DrawAnElement(ByVal de As DrawingElement)
        ' Hidden elements are skipped, and element types not listed below draw nothing.
        If de.ShowElement = False Then Exit Sub
        If de.DrawElementType = DrawingElement.ElementType.LINE Then
            DrawLine(de.StartPoint, de.EndPoint)
        ElseIf de.DrawElementType = DrawingElement.ElementType.LINECONTOUR Then
            DrawLineContour(de.StartPoint, de.EndPoint, de.VerticalExtents, de.Elevation)
        ElseIf de.DrawElementType = DrawingElement.ElementType.FACE Then
            Dim pts(2) As Point3D
            ' A face takes its start, centre and end points, with their Z values, as its three
            ' vertices.
            pts(0) = New Point3D(de.StartPoint, de.StartPointZ)
            pts(1) = New Point3D(de.CenterPoint, de.CenterPointZ)
            pts(2) = New Point3D(de.EndPoint, de.EndPointZ)
            DrawFilledPolygon(pts, de.VerticalExtents, de.Slope, de.SlopeExtents)
        ElseIf de.DrawElementType = DrawingElement.ElementType.ARC Then
            DrawArc(de.StartPoint, de.CenterPoint, de.EndPoint, de.Radius, de.IsCW)
        ElseIf de.DrawElementType = DrawingElement.ElementType.SPIRAL Then
            DrawSpiral(de.StartPoint, de.GetPointAt(0), de.GetPointAt(1), de.EndPoint)
        ElseIf de.DrawElementType = DrawingElement.ElementType.CURVE Then
            DrawCurve(de.StartPoint, de.CenterPoint, de.EndPoint)
        ElseIf de.DrawElementType = DrawingElement.ElementType.CURVES Then
            DrawCurves(de.Points)
        ElseIf de.DrawElementType = DrawingElement.ElementType.POINT Then
            DrawCgPoint(de.CenterPoint, de.ID)
        ElseIf de.DrawElementType = DrawingElement.ElementType.STRUCT Then
            ' ID is converted to StructType, so for structure elements it must hold the enum's
            ' numeric value as a string, or the conversion throws.
            DrawStructPoint(de.CenterPoint, CType(de.ID, StructInfo.StructType))
        ElseIf de.DrawElementType = DrawingElement.ElementType.XPOINT Then
            DrawXPoint(de.CenterPoint, de.ID)
        ElseIf de.DrawElementType = DrawingElement.ElementType.MONUMENT Then
            DrawCgMonument(de.CenterPoint, de.ID)
        End If
    End Sub

    ''' <summary>
    ''' Draws labelled grid lines at a power-of-ten spacing in world units into the bitmap. It skips
    ''' when the control has no size, when the grid is off, or after ClearData has zeroed the
    ''' window.
    ''' </summary>
    Private Sub DrawGrid()
        If Me.Width = 0 Then Exit Sub
        If Me.Height = 0 Then Exit Sub
        If Me._showGrid = False Then Exit Sub
        If Me.originX = 0 AndAlso Me.extentsX = 0 Then Exit Sub
        Dim i As Integer
        Dim xscreenowidth, xscreenoheight As Integer
        Dim xfigure, yfigure, yinc, xinc, y, x As Double
        Dim xscreenmarker, yscreenmarker As Single
        ' makes size of grid dependent on size of plane
        xscreenowidth = Me.Width \ 10
        xscreenoheight = (Me.Height - toolBarZoom.Height) \ 10
        xinc = xscreenowidth / HeightFactor
        yinc = xscreenoheight / HeightFactor
        xfigure = Me.Width / HeightFactor
        yfigure = (Me.Height - toolBarZoom.Height) / HeightFactor

        If xinc <= 0.1 Then
            xinc = 0.01
        ElseIf xinc <= 1 Then
            xinc = 0.1
        ElseIf xinc <= 10 Then
            xinc = 1
        ElseIf xinc <= 100 Then
            xinc = 10
        ElseIf xinc <= 1000 Then
            xinc = 100
        ElseIf xinc <= 10000 Then
            xinc = 1000
        Else
            xinc = 10000
        End If

        ' Aligns the first line to a multiple of the spacing: originX 37 with spacing 10 gives 30.
        ' Mod keeps the sign of originX, so -37 gives -30.
        x = originX - (originX Mod xinc)
        Dim x1 As Double = x

        If yinc <= 0.1 Then
            yinc = 0.01
        ElseIf yinc <= 1 Then
            yinc = 0.1
        ElseIf yinc <= 10 Then
            yinc = 1
        ElseIf yinc <= 100 Then
            yinc = 10
        ElseIf yinc <= 1000 Then
            yinc = 100
        ElseIf yinc <= 10000 Then
            yinc = 1000
        Else
            yinc = 10000
        End If

        y = originY - (originY Mod yinc)
        Dim y1 As Double = y

        Dim xo As Double = originX
        Dim yo As Double = originY

        ' Number of lines across the width. More than 50 widens the spacing tenfold, once.
        Dim xcount1 As Integer = CInt(Math.Truncate(xfigure / xinc))

        If xcount1 > 50 Then
            xinc *= 10
            xcount1 = CInt(Math.Truncate(xfigure / xinc))
        End If

        Dim xs As String
        Dim ys As String

        ' Lines start one step past the aligned origin, and each is labelled 40 pixels above the
        ' bottom of the control.
        For i = 0 To xcount1 - 1
            x1 = x1 + xinc
            xscreenmarker = Me.translateX(x1)
            xs = "" & x1
            ys = "" & y1
            elementGraphics.DrawLine(Me.gridPen, xscreenmarker, 0, xscreenmarker, Me.Height)
            elementGraphics.DrawString(xs, Me.labelFont, Me.gridBrush, xscreenmarker, CSng(Me.Height - 40))
        Next i
        Dim ycount1 As Integer
        ycount1 = CInt(Math.Truncate(yfigure / yinc))

        If ycount1 > 50 Then
            yinc *= 10
            ycount1 = CInt(Math.Truncate(yfigure / yinc))
        End If

        ' Horizontal lines are labelled 5 pixels from the left edge.
        For i = 0 To ycount1 - 1
            y1 = y1 + yinc
            yscreenmarker = Me.translateY(y1)
            xs = "" & x1
            ys = "" & y1
            elementGraphics.DrawLine(Me.gridPen, 0, yscreenmarker, Me.Width, yscreenmarker)
            elementGraphics.DrawString(ys, Me.labelFont, Me.gridBrush, 5, yscreenmarker)
        Next i
    End Sub

    ''' <summary>
    ''' Remove all DrawObjects from the list of DrawObjects
    ''' </summary>
    Public Sub ClearData()
        ' Removes every object and zeroes the window, which makes DrawGrid skip until new
        ' coordinates are set. viewArray and origrange are left as they are.
        drawObjects.Clear()
        xShift = 0
        yShift = 0
        originX = 0
        originY = 0
        extentsX = 0
        extentsY = 0
    End Sub

    ''' <summary>
    ''' Clear all images stored in element Bitmap
    ''' </summary>
    Public Sub ClearAll()
        ' The old Graphics and Bitmap are disposed before new ones are made, so repeated redraws
        ' release their GDI+ objects. The new bitmap takes the control's current size, minus the
        ' toolbar.
        If elementGraphics IsNot Nothing Then elementGraphics.Dispose()
        If elementBit IsNot Nothing Then elementBit.Dispose()
        ' Creates the DrawingElement bitMap with the correct width and height
        elementBit = New Bitmap(Me.Width, Me.Height - toolBarZoom.Height)
        ' Retrieves the Graphics object for the bitMap that will be used for all drawing.
        elementGraphics = Graphics.FromImage(elementBit)
    End Sub
#End Region


    ''' <summary>
    ''' Arrow keys pan the view, and every other key is ignored.
    ''' </summary>
    Private Sub GraphicsPlane_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Select Case e.KeyCode

            Case Keys.Up
                cmd = CommandState.ZOOMUP

            Case Keys.Down
                cmd = CommandState.ZOOMDOWN

            Case Keys.Left
                cmd = CommandState.ZOOMLEFT

            Case Keys.Right
                cmd = CommandState.ZOOMRIGHT

            Case Else
                Exit Sub
        End Select
        MoveWindow()

    End Sub

    ''' <summary>
    ''' Pans by one twentieth of the visible span, so a 200-unit-wide window moves 10 units. The
    ''' move goes through ZoomCoordinates, so each step becomes a new history entry. cmd is set back
    ''' to NONE afterwards.
    ''' </summary>
    Private Sub MoveWindow()
        Try


            Dim movey, movex As Double
            movey = (extentsY - originY) / 20
            movex = (extentsX - originX) / 20

            'The window is first moved, this changes the originX, originY, extentsX, extentsY
            'then those new coordinates are passed to ZoomCoordinates.

            Select Case cmd
                Case CommandState.ZOOMUP
                    ZoomCoordinates(originX, originY + movey, extentsX, extentsY + movey)
                Case CommandState.ZOOMDOWN
                    ZoomCoordinates(originX, originY - movey, extentsX, extentsY - movey)
                Case CommandState.ZOOMRIGHT
                    ZoomCoordinates(originX + movex, originY, extentsX + movex, extentsY)
                Case CommandState.ZOOMLEFT
                    ZoomCoordinates(originX - movex, originY, extentsX - movex, extentsY)
                Case Else
                    Exit Sub
            End Select
            RedrawAll()
            cmd = CommandState.NONE
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Plus and minus reuse the toolbar's zoom-in and zoom-out handling.
    ''' </summary>
    Private Sub GraphicsPlane_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = "+" Then
            Me.toolBar_ButtonClick(New Object, New ToolBarButtonClickEventArgs(Me.toolBarZoomIn))
        ElseIf e.KeyChar = "-" Then
            Me.toolBar_ButtonClick(New Object, New ToolBarButtonClickEventArgs(Me.toolBarZoomOut))
        End If
    End Sub

    Private Sub GraphicsPlane_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Creates the DrawingElement bitMap with the correct width and height
        elementBit = New Bitmap(Me.Width, Me.Height - toolBarZoom.Height)
        ' Retrieves the Graphics object for the bitMap that will be used for all drawing.
        elementGraphics = Graphics.FromImage(elementBit)
        ' labelFontFamily has to be assigned before Load, because the Font constructor rejects Nothing for the
        ' family.
        labelFont = New Font(labelFontFamily, 10, FontStyle.Regular, GraphicsUnit.Pixel)
    End Sub

    ''' <summary>
    ''' Overlays are drawn straight onto the paint surface over the cached bitmap, so they last only
    ''' until the next repaint. MouseMove calls Refresh on every move so they follow the pointer.
    ''' </summary>
    Private Sub GraphicsPlane_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Draw from elementDrawing Image for all stored elements.
        Try

            If Not (elementBit Is Nothing) Then
                e.Graphics.DrawImageUnscaled(elementBit, 0, 0)
            End If

            ' ALWAYS call refresh if ZOOMDYNAMIC or MouseDown to persist the Dynamic box.
            If cmd = CommandState.ZOOMDYNAMIC And bIsMouseDown Then
                ' Draw the current zoom draw rectangle.
                Dim rect As Rectangle = GetZoomRectangle()
                e.Graphics.DrawRectangle(actionPen, rect)
            End If
            ' Exactly one readout is shown: the measuring line from ScreenPt to the pointer, the
            ' profile elevation tracker, or the pointer's world X and Y.
            If ShowMeasurementToolStripMenuItem.Checked Then
                DrawLineWithCircle(e.Graphics, New Point(CInt(ScreenPt.X), CInt(ScreenPt.Y)), New Point(mousex, mousey))
            ElseIf ShowElevationToolStripMenuItem.Checked Then
                DrawVericalLineWithCircle(e, New Point(mousex, mousey))
            Else
                Dim x As Single = CSng(restoreX(mousex))
                Dim y As Single = CSng(restoreY(mousey))

                e.Graphics.DrawString("X: " & x, Me.labelFont, Me.cursorBrush, CInt(mousex + 5), CInt(mousey - 20))
                e.Graphics.DrawString("Y: " & y, Me.labelFont, Me.cursorBrush, CInt(mousex + 5), CInt(mousey - 10))
            End If

            ' Draw CurrentObject to indicate Highlighted Object.
            ' either face, line, circle, square
            If CurrentObjects IsNot Nothing Then
                ' Points and structures get a circle, faces get an outline of their triangle, and
                ' anything else is redrawn through HighlightObject in the Highlight style.
                For Each obj As DrawObject In CurrentObjects
                    Select Case obj.GeomType 'Each object may have different color for now just highlight with one color
                        Case moduleStyles.Styles.Point.ToString, moduleStyles.Styles.XPoint.ToString, _
                            moduleStyles.Styles.CgPoint.ToString, moduleStyles.Styles.Structure.ToString
                            DrawHighLightCircle(e.Graphics, obj, moduleStyles.Styles.Highlight)

                        Case moduleStyles.Styles.Face.ToString
                            HighLightFace(e.Graphics, obj, moduleStyles.Styles.Highlight)

                        Case Else
                            HighlightObject(obj)
                    End Select
                Next obj
            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try

    End Sub

    Private Sub GraphicsPlane_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        ' The press point starts the rubber-band box. Only the left button moves ScreenPt, the
        ' anchor of the measuring line and of the distance label.
        bIsMouseDown = True
        mouseox = e.X
        mouseoy = e.Y

        If e.Button = MouseButtons.Left Then
            ScreenPt.X = e.X
            ScreenPt.Y = e.Y
        End If
    End Sub

    Private Sub GraphicsPlane_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Try


            mousex = e.X
            mousey = e.Y
            Me.Refresh()

            'updates the lable with the tracking distance between mouse down and mouse move
            'current mouse position
            Dim dx As Double = restoreX(ScreenPt.X) - restoreX(e.X)
            Dim dy As Double = restoreY(ScreenPt.Y) - restoreY(e.Y)

            Dim dist As Double = 0
            If dy = 0 Then
                dist = Math.Abs(dx)
            ElseIf dx = 0 Then
                dist = Math.Abs(dy)
            Else
                dist = (dx ^ 2 + dy ^ 2) ^ 0.5
            End If

            LabelDistance.Text = dist.ToString("0.0000")
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

    Private Sub GraphicsPlane_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Dim pnts() As Integer

        mousex = e.X
        mousey = e.Y

        Try


            ' Only dynamic zoom and recentre act on release. cmd is reset afterwards, so each of
            ' these zooms applies to a single click or drag.
            Select Case cmd
                Case CommandState.ZOOMDYNAMIC
                    pnts = getRectanglePoints()
                    ' The pixel corners go through the Integer overload, which converts them to
                    ' world coordinates and appends the view to viewArray. The width sets the scale,
                    ' so a click or a drag with no width leaves the view as it is.
                    If pnts(2) > pnts(0) Then
                        setWindowCoords(pnts(0), pnts(1), pnts(2), pnts(3))
                        RedrawAll()
                    End If
                Case CommandState.ZOOMCENTER
                    ZoomCenter(e)
                    RedrawAll()
            End Select
            cmd = CommandState.NONE
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
        bIsMouseDown = False
    End Sub

    ''' <summary>
    ''' Keeps the current window and recomputes the scales, then redraws into a bitmap of the new
    ''' size.
    ''' </summary>
    Private Sub GraphicsPlane_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        wWidth = Me.Width
        wHeight = Me.Height - toolBarZoom.Height
        ResetScales()
        RedrawAll()
        Me.Refresh()
    End Sub

#Region "Draw Highlight Methods - Point, Face, NotFace or Circle"
    ''' <summary>
    ''' Draws a line between the first two points in the Highlight style, or yellow, 3 pixels and
    ''' solid when that style is missing; errors are logged.
    ''' </summary>
    Private Sub DrawHighlightPipeLine(ByVal g As Graphics, ByVal pts() As PointF)
        'Match the edge of the selection pipeline so that it is within the pipeline not sticking out wider than the pipeline.
        Try


            Dim dStyle As DisplayStyle = Nothing
            Dim PLPen As New Pen(Color.Yellow, 3)
            PLPen.DashStyle = Drawing2D.DashStyle.Solid
            If StyleManager.GetDisplayStyle(dStyle, moduleStyles.Styles.Highlight.ToString) Then
                PLPen.Color = dStyle.StyleColor
                PLPen.Width = dStyle.StyleWeight
                PLPen.DashStyle = dStyle.PenDashStyle
            End If
            g.DrawLine(PLPen, pts(0), pts(1))
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Outlines the triangle of the object's first element in screen space with the given style, or
    ''' in yellow at 1 pixel when the style is missing.
    ''' </summary>
    Private Sub HighLightFace(ByVal g As Graphics, ByVal drwobj As DrawObject, ByVal style As moduleStyles.Styles)
        Dim pts(2) As PointF
        Dim de As DrawingElement = drwobj.Elements(0)
        pts(0).X = translateX(de.StartPoint.XCoordinate)
        pts(0).Y = translateY(de.StartPoint.YCoordinate)
        pts(1).X = translateX(de.CenterPoint.XCoordinate)
        pts(1).Y = translateY(de.CenterPoint.YCoordinate)
        pts(2).X = translateX(de.EndPoint.XCoordinate)
        pts(2).Y = translateY(de.EndPoint.YCoordinate)

        Dim dStyle As DisplayStyle = Nothing
        Dim HLPen As New Pen(Color.Yellow, 1)
        HLPen.DashStyle = Drawing2D.DashStyle.Solid
        If StyleManager.GetDisplayStyle(dStyle, style.ToString) Then
            HLPen.Color = dStyle.StyleColor
            HLPen.Width = dStyle.StyleWeight
            HLPen.DashStyle = dStyle.PenDashStyle
        End If
        g.DrawPolygon(HLPen, pts)
    End Sub

    ''' <summary>
    ''' Centres the circle on the object's centre point, or on the middle of its range, in screen
    ''' coordinates.
    ''' </summary>
    Private Sub DrawHighLightCircle(ByVal g As Graphics, ByVal drwobj As DrawObject, ByVal style As moduleStyles.Styles)
        Dim centerpt As PointF = getCenterPointForObjectRange(drwobj)
        DrawHighLightCircle(g, centerpt, style)
    End Sub

    ''' <summary>
    ''' The ellipse extends radius1 left and right and radius2 up and down, 10 pixels each by
    ''' default. A new pen copies the style's colour, width and dash.
    ''' </summary>
    Private Sub DrawHighLightCircle(ByVal g As Graphics, ByVal pt As PointF, ByVal style As moduleStyles.Styles, Optional ByVal radius1 As Double = 10, _
            Optional ByVal radius2 As Double = 10, Optional ByVal drwObject As DrawObject = Nothing)
        Try
            Dim ptcenter As Point = New Point(CInt(pt.X), CInt(pt.Y))
            Dim ptstart As Point = New Point(CInt(ptcenter.X - radius1), CInt(ptcenter.Y - radius2))

            Dim galaxy As Rectangle = New Rectangle(ptstart, New Size(CInt(radius1 * 2), CInt(radius2 * 2)))


            Dim dStyle As DisplayStyle = Nothing
            Dim HLCPen As New Pen(Color.Yellow, 1)
            HLCPen.DashStyle = Drawing2D.DashStyle.Solid
            If StyleManager.GetDisplayStyle(dStyle, style.ToString) Then
                HLCPen.Color = dStyle.StyleColor
                HLCPen.Width = dStyle.StyleWeight
                HLCPen.DashStyle = dStyle.PenDashStyle
            End If
            g.DrawEllipse(New Pen(HLCPen.Color, HLCPen.Width) With {.DashStyle = HLCPen.DashStyle}, galaxy)
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Draws a line from the edge of a circle around ptStart to ptEnd. Without a pen, the circle is
    ''' drawn and the line uses a white 2-pixel pen. With a pen, no circle is drawn and the pen gets
    ''' an arrowhead end cap, which stays on that pen afterwards. Example: start (0, 0), end (10, 0)
    ''' and radius 5 move the start to (5, 0).
    ''' </summary>
    Private Sub DrawLineWithCircle(ByVal g As Graphics, ByVal ptStart As Point, ByVal ptEnd As Point, Optional ByVal dPen As Pen = Nothing, Optional ByVal radius As Double = 5)
        Try
            Dim circleStart As Point = New Point(CInt(ptStart.X - radius), CInt(ptStart.Y - radius))
            Dim galaxy As Rectangle = New Rectangle(circleStart, New Size(CInt(radius * 2), CInt(radius * 2)))
            ' Calculate New start point based on Radius
            '
            Dim cos, sin As Double
            Dim newStart As Point
            ' Comparing a Point with Nothing compares it with (0, 0), so an end point at the
            ' top-left pixel, or the empty Point from getSlopeArrowEndPoint, draws nothing.
            If ptEnd <> Nothing Then
                Dim tangent As Double = Double.PositiveInfinity
                ' A vertical line has no finite slope, so tangent stays infinite and Atan gives 90
                ' degrees.
                If ptEnd.X - ptStart.X <> 0 Then tangent = CDbl(ptEnd.Y - ptStart.Y) / CDbl(ptEnd.X - ptStart.X)
                Dim theta As Double = Math.Atan(tangent)
                cos = Math.Cos(theta) * radius
                sin = Math.Sin(theta) * radius
                newStart = ptStart

                ' Atan only covers -90 to 90 degrees, so the offset is mirrored when the end lies
                ' to the left.
                If ptEnd.X > ptStart.X Then
                    newStart.X = CInt(newStart.X + cos)
                    newStart.Y = CInt(newStart.Y + sin)
                ElseIf ptEnd.X < ptStart.X Then
                    newStart.X = CInt(newStart.X - cos)
                    newStart.Y = CInt(newStart.Y - sin)
                ElseIf ptEnd.Y > ptStart.Y Then
                    newStart.Y = CInt(newStart.Y + sin)
                Else
                    newStart.Y = CInt(newStart.Y - sin)
                End If

                If dPen Is Nothing Then
                    dPen = New Pen(Color.White, 2)
                    g.DrawEllipse(New Pen(dPen.Color, dPen.Width) With {.DashStyle = Drawing2D.DashStyle.Solid}, galaxy)
                Else
                    Dim gp As New Drawing2D.GraphicsPath
                    ' The path outlines the arrowhead shape that becomes the pen's custom end cap.
                    gp.AddLine(New Point(-2, -1), New Point(0, 4))
                    gp.AddLine(New Point(0, 4), New Point(2, -1))
                    gp.AddLine(New Point(2, -1), New Point(0, -1))
                    gp.AddLine(New Point(0, -1), New Point(-2, -1))
                    Dim huge As New Drawing2D.CustomLineCap(gp, Nothing)
                    huge.SetStrokeCaps(Drawing2D.LineCap.Triangle, Drawing2D.LineCap.Triangle)
                    dPen.CustomEndCap = huge
                    dPen.StartCap = Drawing2D.LineCap.Flat
                End If
                g.DrawLine(dPen, newStart, ptEnd)
            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Tracks the profile at the pointer. The station is the pointer's world X, and the elevation
    ''' comes from getElevationAtStation on the current profile data. A circle marks that elevation
    ''' on screen, with a line from it to the pointer. Errors are swallowed so painting goes on.
    ''' </summary>
    Private Sub DrawVericalLineWithCircle(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal ptCurrent As Point)
        Try
            Dim iSta, iElev As Single
            Dim dPen As Pen
            Dim pname As String
            Dim ptStart As Point
            Dim cos, sin, radius As Double
            Dim sta, elev As Double
            ' Don't rely on moue location for station 
            ' if elements in profileview draw elements from left to right
            ' the distance from profileview origin to elements gets greater
            ' as you go to the right. We can just calculate station elevation
            ' from x, since stations are sequential, no gaps or overlaps. 
            ' also each element has its own stationEquation.. ltr change to db.writeStation(x,y, profile index)
            sta = restoreX(ptCurrent.X)
            pname = ProfileName()
            elev = translateY(getElevationAtStation(sta, ProfileElementData))
            ptStart = New Point(ptCurrent.X, elev)
            radius = 5
            ' Atan of infinity is 90 degrees, so cos is practically 0 and sin equals the radius.
            ' The line therefore starts 5 pixels above or below the marker, on the side where the
            ' pointer is.
            Dim theta As Double = Math.Atan(Double.PositiveInfinity)
            cos = Math.Cos(theta) * radius
            sin = Math.Sin(theta) * radius
            Dim galaxy As New Rectangle(New Point(CInt(ptStart.X - radius), CInt(ptStart.Y - radius)), New Size(CInt(radius * 2), CInt(radius * 2)))
            dPen = New Pen(Color.White, 1)
            e.Graphics.DrawEllipse(dPen, galaxy)
            ptStart.X = ptStart.X - cos
            If ptCurrent.Y > elev Then
                ptStart.Y = ptStart.Y + sin
            Else
                ptStart.Y = ptStart.Y - sin
            End If
            e.Graphics.DrawLine(dPen, ptStart, ptCurrent)
            ' The station and elevation labels are converted back from screen positions, so they
            ' carry the rounding of the pixel grid.
            iSta = restoreX(ptStart.X)
            iElev = restoreY(elev)
            e.Graphics.DrawString("Tracking - " & pname, Me.labelFont, Me.cursorBrush, CInt(ptCurrent.X + 5), CInt(ptCurrent.Y - 30))
            e.Graphics.DrawString("Sta: " & iSta, Me.labelFont, Me.cursorBrush, CInt(ptCurrent.X + 5), CInt(ptCurrent.Y - 20))
            e.Graphics.DrawString("Elev: " & iElev, Me.labelFont, Me.cursorBrush, CInt(ptCurrent.X + 5), CInt(ptCurrent.Y - 10))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' DrawAnObject writes into elementGraphics, the cached bitmap, not the paint surface. The
    ''' highlight therefore stays in the bitmap and shows on screen once the bitmap is painted
    ''' again, until the next RedrawAll rebuilds it. It also leaves currentPen in the Highlight
    ''' style. Arithmetic errors get the same "Zoom Error" status handling as in DrawAllObjects.
    ''' </summary>
    Private Sub HighlightObject(ByVal drwObj As DrawObject)
        Try
            DrawAnObject(drwObj, moduleStyles.Styles.Highlight)
            If Not moduleMain.frmMain Is Nothing Then moduleMain.frmMain.ToolStripStatusLabel1.Text = "Ready"
        Catch ex As ArithmeticException
            If moduleMain.frmMain Is Nothing Then
                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
            ElseIf Not (moduleMain.frmMain.ToolStripStatusLabel1.Text = "Zoom Error") Then
                Beep()
                moduleMain.frmMain.ToolStripStatusLabel1.Text = "Zoom Error"
            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Centroid of the first element's three points in world coordinates, rounded to whole units by
    ''' going through an integer Point. Example: (0, 0), (1, 0) and (0, 1) average to about (0.33,
    ''' 0.33) and come back as (0, 0).
    ''' </summary>
    Public Function getCentroidPointForObject(ByVal drwObj As DrawObject) As PointF
        Dim pts(2) As PointF
        Dim el As DrawingElement = drwObj.Elements(0)
        pts(0).X = el.StartPoint.XCoordinate
        pts(0).Y = el.StartPoint.YCoordinate
        pts(1).X = el.CenterPoint.XCoordinate
        pts(1).Y = el.CenterPoint.YCoordinate
        pts(2).X = el.EndPoint.XCoordinate
        pts(2).Y = el.EndPoint.YCoordinate

        Dim PT As Point = New Point(CInt(AverageX(pts)), CInt(AverageY(pts)))
        Dim RS = CType(PT, PointF)
        'return double x and double y

        Dim rs1 As New PointF(RS.X, RS.Y)
        getCentroidPointForObject = rs1


    End Function

    ''' <summary>
    ''' Screen position of the object's CenterPoint, or of the middle of its ObjectRange when it has
    ''' none. Example: range (0, 0)-(10, 4) gives world (5, 2) before translation.
    ''' </summary>
    Public Function getCenterPointForObjectRange(ByVal drwObj As DrawObject, Optional ByVal Centroid As Boolean = False) As PointF
        Dim RS As PointF
        If drwObj.CenterPoint Is Nothing Then
            RS.X = CSng(drwObj.ObjectRange.OriginX + (drwObj.ObjectRange.ExtentsX - drwObj.ObjectRange.OriginX) / 2)
            RS.Y = CSng(drwObj.ObjectRange.OriginY + (drwObj.ObjectRange.ExtentsY - drwObj.ObjectRange.OriginY) / 2)
        Else
            RS = New PointF(CSng(drwObj.CenterPoint.XCoordinate), CSng(drwObj.CenterPoint.YCoordinate))
        End If
        Dim rs1 As New PointF(translateX(RS.X), translateY(RS.Y))
        getCenterPointForObjectRange = rs1
    End Function
#End Region

#Region "Highlighted Menu Click Handlers - ShowMeasurement and ShowElevation"
    ''' <summary>
    ''' Measurement and elevation tracking exclude each other; turning measurement on turns
    ''' elevation off.
    ''' </summary>
    Private Sub ShowMeasurementToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowMeasurementToolStripMenuItem.Click
        ShowMeasurementToolStripMenuItem.Checked = Not ShowMeasurementToolStripMenuItem.Checked
        If ShowMeasurementToolStripMenuItem.Checked Then
            ShowElevationToolStripMenuItem.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Toggles elevation tracking, and clears measurement whenever it is checked.
    ''' </summary>
    Private Sub ShowElevationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowElevationToolStripMenuItem.Click
        ShowElevationToolStripMenuItem.Checked = Not ShowElevationToolStripMenuItem.Checked
        If ShowMeasurementToolStripMenuItem.Checked Then
            ShowMeasurementToolStripMenuItem.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The measuring anchor moves to the last press point, where the menu was requested. Elevation
    ''' tracking is offered only on the control named GraphicsPlaneProfileView and is switched off
    ''' everywhere else.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        ScreenPt.X = mouseox
        ScreenPt.Y = mouseoy

        If Not Me.Name = "GraphicsPlaneProfileView" Then
            ShowElevationToolStripMenuItem.Visible = False
            ShowElevationToolStripMenuItem.Checked = False
        Else
            ShowElevationToolStripMenuItem.Visible = True
        End If
    End Sub

#End Region

#Region "ToolBar Subs and Functions"
    ''' <summary>
    ''' Buttons are identified by Name, so the keyboard, wheel and double-click handlers can pass
    ''' button objects in directly. Dynamic zoom and recentre only set cmd and wait for the mouse;
    ''' the other buttons act at once.
    ''' </summary>
    Private Sub toolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles toolBarZoom.ButtonClick
        Dim iHeight, iWidth As Double

        Try
            Dim buttonName As String = e.Button.Name
            If buttonName = Me.toolBarZoomDynamic.Name Then
                cmd = CommandState.ZOOMDYNAMIC
                ShowMeasurementToolStripMenuItem.Checked = False
                ShowElevationToolStripMenuItem.Checked = False
            ElseIf buttonName = toolBarZoomAll.Name Then
                cmd = CommandState.ZOOMEXTENTS
                ' Zoom-all goes to the cross-section objects when there are any. Otherwise it goes
                ' back to origrange from InitializeCoordinates, which does not add a history
                ' entry.
                If Me.CrossSectionObjects.Count > 0 Then
                    ZoomToDesignObjects(moduleMain.frmMain.CheckBoxZoomToDesign.Checked)
                Else
                    setWindowCoords(origrange.OriginX, origrange.OriginY, origrange.ExtentsX, origrange.ExtentsY)
                    RedrawAll()
                End If

            ElseIf buttonName = toolBarZoomIn.Name Then
                ' iHeight holds a quarter of the X span and iWidth a quarter of the Y span.
                ' Zooming in trims them from each side, so 0..100 becomes 25..75. Zooming out adds
                ' them, so 0..100 becomes -25..125.
                iHeight = (extentsX - originX) / 4
                iWidth = (extentsY - originY) / 4
                ZoomCoordinates(originX + iHeight, originY + iWidth, extentsX - iHeight, extentsY - iWidth)
                RedrawAll()
            ElseIf buttonName = toolBarZoomOut.Name Then
                iHeight = (extentsX - originX) / 4
                iWidth = (extentsY - originY) / 4
                ZoomCoordinates(originX - iHeight, originY - iWidth, extentsX + iHeight, extentsY + iWidth)
                RedrawAll()
            ElseIf buttonName = Me.ToolBarNext.Name Then
                ' The index changes first, then SetViewByIndex keeps it within viewArray.
                iViewNdx += 1
                cmd = CommandState.ZOOMNEXT
                SetViewByIndex(iViewNdx)
            ElseIf buttonName = ToolBarPrevious.Name Then
                iViewNdx -= 1
                cmd = CommandState.ZOOMPREV
                SetViewByIndex(iViewNdx)
            ElseIf buttonName = Me.toolBarZoomReCenter.Name Then
                cmd = CommandState.ZOOMCENTER

            ElseIf buttonName = Me.ToolBarButtonLeft.Name Then
                cmd = CommandState.ZOOMLEFT
                MoveWindow()
            ElseIf buttonName = Me.ToolBarButtonRight.Name Then
                cmd = CommandState.ZOOMRIGHT
                MoveWindow()
            ElseIf buttonName = Me.ToolBarButtonUp.Name Then
                cmd = CommandState.ZOOMUP
                MoveWindow()
            ElseIf buttonName = Me.ToolBarButtonDown.Name Then
                cmd = CommandState.ZOOMDOWN
                MoveWindow()
            End If

            Me.Refresh()
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Scrolling forward zooms in and scrolling backward zooms out, by the same steps as the
    ''' buttons. A zero delta counts as backward.
    ''' </summary>
    Private Sub GraphicsPlane_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        If e.Delta > 0 Then  ' forward scroll up
            toolBar_ButtonClick(toolBarZoomIn, New System.Windows.Forms.ToolBarButtonClickEventArgs(toolBarZoomIn))
        Else  '-- backward scroll down
            toolBar_ButtonClick(toolBarZoomOut, New System.Windows.Forms.ToolBarButtonClickEventArgs(toolBarZoomOut))
        End If
    End Sub
    ''' <summary>
    ''' A middle-button double-click does a zoom-all.
    ''' </summary>
    Private Sub GraphicsPlane_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDoubleClick
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            toolBar_ButtonClick(toolBarZoomAll, New System.Windows.Forms.ToolBarButtonClickEventArgs(toolBarZoomAll))
        End If
    End Sub
    ''' <summary>
    ''' A middle click recentres at the pointer right away, without setting cmd.
    ''' </summary>
    Private Sub GraphicsPlane_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            ZoomCenter(e)
            RedrawAll()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Keeps the visible span and puts the world point under the mouse at the centre. The change is
    ''' recorded through ZoomCoordinates, and the caller redraws.
    ''' </summary>
    Private Sub ZoomCenter(ByVal e As System.Windows.Forms.MouseEventArgs)
        'zooms to the center of the screen, the center being the location of the mouse pointer.
        Dim dx As Double = (extentsX - originX) / 2
        Dim dy As Double = (extentsY - originY) / 2
        Dim x, y As Double
        x = restoreX(e.X)
        y = restoreY(e.Y)
        ZoomCoordinates(x - dx, y - dy, x + dx, y + dy)
    End Sub

    ''' <summary>
    ''' Taking focus on hover lets the arrow keys, plus and minus and the wheel reach this control
    ''' without a click.
    ''' </summary>
    Private Sub GraphicsPlane_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        Me.Focus()
    End Sub

    ''' <summary>
    ''' The pending action held in cmd. ZOOMDYNAMIC and ZOOMCENTER wait for a mouse release,
    ''' MoveWindow acts on the four pan values, and NONE means idle.
    ''' </summary>
    Public Enum CommandState As Integer
        NONE
        ZOOMEXTENTS
        ZOOMDYNAMIC
        ZOOMPREV
        ZOOMNEXT
        ZOOMCENTER
        ZOOMUP
        ZOOMDOWN
        ZOOMLEFT
        ZOOMRIGHT
    End Enum

End Class

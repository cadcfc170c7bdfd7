' Registers a corridor subassembly's input parameters and draws its cross-section as points, links
' and shapes added to the corridor state. GetInputParametersImplement adds named parameters with
' defaults taken from the class fields. DrawImplement reads those same names back, and falls back
' to the same fields whenever a read throws. It then picks one of four fixed profiles by
' InsertionPoint and FullHalfWall and mirrors the offsets with Direction. Each profile is a closed
' loop of links turned into one shape. A nonzero FootingDepth adds a second rectangular shape
' below the base.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo

Public Class BraneRo
    Inherits SATemplate

#Region "Variable Declarations"

    ''' <summary>
    ''' Side 0 gives Direction +1, so profiles extend toward positive offsets by default.
    ''' </summary>
    Const SideDefault = 0
    ''' <summary>
    ''' Any InsertionPoint other than 1, including this default, takes the first drawing branch.
    ''' </summary>
    Const InsertionPointDefault = 0
    ''' <summary>
    ''' Index 0 selects the full-width profile; 1 selects the half-width one.
    ''' </summary>
    Const WallWidthIndexDefault = 0

    ' Code Defaults
    Dim PointCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    ''' <summary>
    ''' Not registered as a parameter, so the vertical end links and the links shared with a footing
    ''' always carry this code, whatever the user sets.
    ''' </summary>
    Dim LinkCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    ''' <summary>
    ''' Two codes joined by a comma; every code string is passed to FormatCodes with "," as the
    ''' separator.
    ''' </summary>
    Dim TopLinkCodeDefault As String = CodesSpecific.Codes.Barrier.Code + "," + CodesSpecific.Codes.Top.Code
    ''' <summary>
    ''' Used for the bottom code whenever the BottomLinkCode parameter read throws.
    ''' </summary>
    Dim BottomLinkCodeDefault As String = CodesSpecific.Codes.Datum.Code
    Dim BarrierShapeCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    ''' <summary>
    ''' BarrierWidth starts here and becomes 1.25 for the half wall; only the top-insertion
    ''' half-wall branch reads it, so there it is always 1.25.
    ''' </summary>
    Dim BarrierWidthDefault As Double = 2.0
    ''' <summary>
    ''' A depth of exactly 0 draws no footing and puts the bottom code on the barrier's own base
    ''' link.
    ''' </summary>
    Dim FootingDepthDefault As Double = 0
    Dim SlopeDefault As Double = 0.0

#End Region

#Region "Subassembly Parameters"

    ''' <summary>
    ''' Specifies the input parameters of the subassembly.
    ''' This function is called when the user opts to modify the subassembly parameters from toolspace (edit command),
    ''' and on initial creation of the subassembly through the tool palettes.
    ''' </summary>
    ''' <param name="corridorState">Holds the parameter collections the parameters are added to.</param>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        Dim paramsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramsLong As ParamLongCollection = corridorState.ParamsLong
        Dim paramsString As ParamStringCollection = corridorState.ParamsString

        ' These keys must match the strings DrawImplement reads; a mismatch would silently fall
        ' back to the defaults.
        paramsLong.Add("Side", SideDefault)
        paramsLong.Add("InsertionPoint", InsertionPointDefault)
        paramsLong.Add("FullHalfWall", WallWidthIndexDefault)

        ' The default of 0 means a new instance draws without a footing until the user enters a
        ' depth.
        paramsDouble.Add("FootingDepth", FootingDepthDefault)

        paramsString.Add("PointCode", PointCodeDefault)
        paramsString.Add("TopLinkCode", TopLinkCodeDefault)
        paramsString.Add("BottomLinkCode", BottomLinkCodeDefault)
        ' DrawImplement appends the default barrier code after whatever value is stored here.
        paramsString.Add("BarrierShapeCode", BarrierShapeCodeDefault)

    End Sub

#End Region

#Region "Draw Implementation"

    ''' <summary>
    ''' DrawImplement is the function called by roadway corridor to draw your subassembly.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

#Region "Gather Input"

        ' The three parameter collections supply the inputs; every point, link and shape is
        ' appended to the three geometry collections in the order it is drawn.
        Dim paramsLong As ParamLongCollection = corridorState.ParamsLong
        Dim paramsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramsString As ParamStringCollection = corridorState.ParamsString
        Dim Points As PointCollection = corridorState.Points
        Dim Links As LinkCollection = corridorState.Links
        Dim Shapes As ShapeCollection = corridorState.Shapes


        ' calculate direction variable depending on side
        Dim Side As Long
        Try
            Side = paramsLong.Value("Side")        ' Side: "Left=0, Right=1"
        Catch
            Side = SideDefault
        End Try
        ' Direction multiplies every horizontal increment below. Side 1 gives -1; any other value,
        ' including a failed read, gives +1. Example: the full wall's last point lands at offset
        ' 2.0 for Side 0 and -2.0 for Side 1.
        Dim Direction As Integer = 1
        If Side = 1 Then Direction = -1

        Dim InsertionPoint As Long
        Try
            InsertionPoint = paramsLong.Value("InsertionPoint")    ' InsertionPoint: "Datum=0,Top=1"
        Catch
            InsertionPoint = InsertionPointDefault
        End Try


        Dim FullHalfWall As Long
        Dim BarrierWidth As Double
        Dim FootingDepth As Double
        Dim PointCode As String
        Dim TopLinkCode As String
        Dim BottomLinkCode As String
        Dim BarrierShapeCode As String

        ' Each read is wrapped so that a throwing read falls back to its field default instead of
        ' aborting the draw.
        Try
            FullHalfWall = paramsLong.Value("FullHalfWall")    ' FullHalfWall: "Full=0,Half=1"
        Catch ex As Exception
            FullHalfWall = WallWidthIndexDefault
        End Try
        ' The width comes from the index, not from a parameter: 2.0 for full and 1.25 for half.
        BarrierWidth = BarrierWidthDefault
        If FullHalfWall = 1 Then BarrierWidth = 1.25
        Try
            FootingDepth = paramsDouble.Value("FootingDepth")
        Catch ex As Exception
            FootingDepth = FootingDepthDefault
        End Try
        Try
            PointCode = paramsString.Value("PointCode")
        Catch ex As Exception
            PointCode = PointCodeDefault
        End Try
        Try
            TopLinkCode = paramsString.Value("TopLinkCode")
        Catch ex As Exception
            TopLinkCode = TopLinkCodeDefault
        End Try
        Try
            BottomLinkCode = paramsString.Value("BottomLinkCode")
        Catch ex As Exception
            BottomLinkCode = BottomLinkCodeDefault
        End Try
        Try
            ' The default barrier code is always appended, so a stored value "X" becomes "X,"
            ' followed by that code. If the read throws, only the default is used.
            BarrierShapeCode = paramsString.Value("BarrierShapeCode") + "," + BarrierShapeCodeDefault

        Catch ex As Exception
            BarrierShapeCode = BarrierShapeCodeDefault
        End Try

#End Region

        ' Any value other than 1 draws with the origin at the base corner on the sloped side.
        If InsertionPoint <> 1 Then
            If FullHalfWall = 0 Then
                ' In VB an upper bound of 7 gives eight elements, indexed 0 to 7.
                Dim BarrierPoint(7) As Point
                Dim BarrierLink(7) As Link
                ' Add points
                BarrierPoint(0) = Points.Add(0, 0, FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' The first point rises straight up from the origin by 3/12 = 0.25.
                BarrierPoint(1) = Points.Add(BarrierPoint(0).Offset, BarrierPoint(0).Elevation + (3 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' The profile then steps outward 5/12 ≈ 0.4167 and up 7/12 ≈ 0.5833, reaching an
                ' elevation of ≈ 0.8333.
                BarrierPoint(2) = Points.Add(BarrierPoint(1).Offset + (5 / 12) * Direction, BarrierPoint(1).Elevation + (7 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' A steeper face follows: 2.25/12 = 0.1875 out and 22/12 ≈ 1.8333 up, giving an
                ' offset of ≈ 0.6042 and an elevation of ≈ 2.6667.
                BarrierPoint(3) = Points.Add(BarrierPoint(2).Offset + (2.25 / 12) * Direction, BarrierPoint(2).Elevation + (22 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' The flat top spans 9.5/12 ≈ 0.7917, ending at an offset of ≈ 1.3958.
                BarrierPoint(4) = Points.Add(BarrierPoint(3).Offset + (9.5 / 12) * Direction, BarrierPoint(3).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' Points 5 and 6 mirror points 2 and 1 by reusing their elevations and repeating
                ' the 0.1875 and 0.4167 steps. Point 6 therefore lands at offset 2.0 (times
                ' Direction) and elevation 0.25.
                BarrierPoint(5) = Points.Add(BarrierPoint(4).Offset + (2.25 / 12) * Direction, BarrierPoint(2).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(6) = Points.Add(BarrierPoint(5).Offset + (5 / 12) * Direction, BarrierPoint(1).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' Dropping to elevation 0 under point 6 closes a base 2.0 wide. That width comes
                ' from the increments, not from BarrierWidth.
                BarrierPoint(7) = Points.Add(BarrierPoint(6).Offset, BarrierPoint(0).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' Add links
                BarrierLink(0) = Links.Add(BarrierPoint(0), BarrierPoint(1), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                BarrierLink(1) = Links.Add(BarrierPoint(1), BarrierPoint(2), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(2) = Links.Add(BarrierPoint(2), BarrierPoint(3), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(3) = Links.Add(BarrierPoint(3), BarrierPoint(4), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(4) = Links.Add(BarrierPoint(4), BarrierPoint(5), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(5) = Links.Add(BarrierPoint(5), BarrierPoint(6), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(6) = Links.Add(BarrierPoint(6), BarrierPoint(7), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                ' This is an exact comparison with 0. The base link carries BottomLinkCode only
                ' when there is no footing, because otherwise the footing's underside carries it.
                If FootingDepth = 0 Then
                    BarrierLink(7) = Links.Add(BarrierPoint(7), BarrierPoint(0), FDOTSAUtilities.FormatCodes(BottomLinkCode, ","))
                    ' Shapes.Add takes the whole link array, so every element must be assigned
                    ' first. That is why the closing link is added in both branches before the
                    ' shape.
                    Dim BarrierShape As Shape = Shapes.Add(BarrierLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                Else
                    BarrierLink(7) = Links.Add(BarrierPoint(7), BarrierPoint(0), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    Dim BarrierShape As Shape = Shapes.Add(BarrierLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                    ' The footing uses four new points. Two duplicate the barrier's base corners
                    ' and two lie FootingDepth below them, so the two shapes share positions but
                    ' not point objects.
                    Dim FootingPoint(3) As Point
                    Dim FootingLink(3) As Link
                    ' FootingPoint 1 copies the far base corner, which is point 7 in this profile.
                    FootingPoint(0) = Points.Add(BarrierPoint(0).Offset, BarrierPoint(0).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(1) = Points.Add(BarrierPoint(7).Offset, BarrierPoint(7).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    ' The depth is subtracted, so a positive value extends the footing below
                    ' elevation 0. Example: depth 1.0 with Side 0 gives corners (0,0), (2,0),
                    ' (2,-1) and (0,-1).
                    FootingPoint(2) = Points.Add(FootingPoint(1).Offset, FootingPoint(1).Elevation - FootingDepth, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(3) = Points.Add(FootingPoint(0).Offset, FootingPoint(2).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingLink(0) = Links.Add(FootingPoint(0), FootingPoint(1), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    FootingLink(1) = Links.Add(FootingPoint(1), FootingPoint(2), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    ' The footing's underside is the only footing link coded with BottomLinkCode.
                    FootingLink(2) = Links.Add(FootingPoint(2), FootingPoint(3), FDOTSAUtilities.FormatCodes(BottomLinkCode, ","))
                    FootingLink(3) = Links.Add(FootingPoint(3), FootingPoint(0), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    ' The footing shape receives the same combined shape code as the barrier.
                    Dim FootingShape As Shape = Shapes.Add(FootingLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                End If
            Else
                ' Half wall (1.25 feet) case
                Dim BarrierPoint(5) As Point
                ' Six points and six links make the half-width loop.
                Dim BarrierLink(5) As Link

                ' Add points
                BarrierPoint(0) = Points.Add(0, 0, FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(1) = Points.Add(BarrierPoint(0).Offset, BarrierPoint(0).Elevation + (3 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(2) = Points.Add(BarrierPoint(1).Offset + (5 / 12) * Direction, BarrierPoint(1).Elevation + (7 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(3) = Points.Add(BarrierPoint(2).Offset + (2.25 / 12) * Direction, BarrierPoint(2).Elevation + (22 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' The top step here is 7.75/12 ≈ 0.6458, taking the offset from ≈ 0.6042 to 1.25.
                ' The sloped faces stay on the origin side and the back is vertical.
                BarrierPoint(4) = Points.Add(BarrierPoint(3).Offset + (7.75 / 12) * Direction, BarrierPoint(3).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' Point 5 drops straight to elevation 0 at offset 1.25, which is the half-wall
                ' base width.
                BarrierPoint(5) = Points.Add(BarrierPoint(4).Offset, BarrierPoint(0).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))

                ' Add links
                BarrierLink(0) = Links.Add(BarrierPoint(0), BarrierPoint(1), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                BarrierLink(1) = Links.Add(BarrierPoint(1), BarrierPoint(2), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(2) = Links.Add(BarrierPoint(2), BarrierPoint(3), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(3) = Links.Add(BarrierPoint(3), BarrierPoint(4), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(4) = Links.Add(BarrierPoint(4), BarrierPoint(5), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                ' The footing logic matches the full wall, except that its far corner comes from
                ' point 5. Example: depth 0.5 gives a rectangle from offset 0 to 1.25 and
                ' elevation 0 to -0.5.
                If FootingDepth = 0 Then
                    BarrierLink(5) = Links.Add(BarrierPoint(5), BarrierPoint(0), FDOTSAUtilities.FormatCodes(BottomLinkCode, ","))
                    Dim BarrierShape As Shape = Shapes.Add(BarrierLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                Else
                    BarrierLink(5) = Links.Add(BarrierPoint(5), BarrierPoint(0), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    Dim BarrierShape As Shape = Shapes.Add(BarrierLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                    Dim FootingPoint(3) As Point
                    Dim FootingLink(3) As Link
                    FootingPoint(0) = Points.Add(BarrierPoint(0).Offset, BarrierPoint(0).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(1) = Points.Add(BarrierPoint(5).Offset, BarrierPoint(5).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(2) = Points.Add(FootingPoint(1).Offset, FootingPoint(1).Elevation - FootingDepth, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(3) = Points.Add(FootingPoint(0).Offset, FootingPoint(2).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingLink(0) = Links.Add(FootingPoint(0), FootingPoint(1), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    FootingLink(1) = Links.Add(FootingPoint(1), FootingPoint(2), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    FootingLink(2) = Links.Add(FootingPoint(2), FootingPoint(3), FDOTSAUtilities.FormatCodes(BottomLinkCode, ","))
                    FootingLink(3) = Links.Add(FootingPoint(3), FootingPoint(0), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    Dim FootingShape As Shape = Shapes.Add(FootingLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                End If
            End If
        Else
            ' This builds exactly the same points, links and codes as the full-wall case of the
            ' other insertion branch, so InsertionPoint does not change the full-wall profile.
            If FullHalfWall = 0 Then
                Dim BarrierPoint(7) As Point
                Dim BarrierLink(7) As Link
                ' Add points
                BarrierPoint(0) = Points.Add(0, 0, FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(1) = Points.Add(BarrierPoint(0).Offset, BarrierPoint(0).Elevation + (3 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(2) = Points.Add(BarrierPoint(1).Offset + (5 / 12) * Direction, BarrierPoint(1).Elevation + (7 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(3) = Points.Add(BarrierPoint(2).Offset + (2.25 / 12) * Direction, BarrierPoint(2).Elevation + (22 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(4) = Points.Add(BarrierPoint(3).Offset + (9.5 / 12) * Direction, BarrierPoint(3).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(5) = Points.Add(BarrierPoint(4).Offset + (2.25 / 12) * Direction, BarrierPoint(2).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(6) = Points.Add(BarrierPoint(5).Offset + (5 / 12) * Direction, BarrierPoint(1).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(7) = Points.Add(BarrierPoint(6).Offset, BarrierPoint(0).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' Add links
                BarrierLink(0) = Links.Add(BarrierPoint(0), BarrierPoint(1), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                BarrierLink(1) = Links.Add(BarrierPoint(1), BarrierPoint(2), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(2) = Links.Add(BarrierPoint(2), BarrierPoint(3), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(3) = Links.Add(BarrierPoint(3), BarrierPoint(4), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(4) = Links.Add(BarrierPoint(4), BarrierPoint(5), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(5) = Links.Add(BarrierPoint(5), BarrierPoint(6), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(6) = Links.Add(BarrierPoint(6), BarrierPoint(7), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                If FootingDepth = 0 Then
                    BarrierLink(7) = Links.Add(BarrierPoint(7), BarrierPoint(0), FDOTSAUtilities.FormatCodes(BottomLinkCode, ","))
                    Dim BarrierShape As Shape = Shapes.Add(BarrierLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                Else
                    BarrierLink(7) = Links.Add(BarrierPoint(7), BarrierPoint(0), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    Dim BarrierShape As Shape = Shapes.Add(BarrierLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                    Dim FootingPoint(3) As Point
                    Dim FootingLink(3) As Link
                    FootingPoint(0) = Points.Add(BarrierPoint(0).Offset, BarrierPoint(0).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(1) = Points.Add(BarrierPoint(7).Offset, BarrierPoint(7).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(2) = Points.Add(FootingPoint(1).Offset, FootingPoint(1).Elevation - FootingDepth, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(3) = Points.Add(FootingPoint(0).Offset, FootingPoint(2).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingLink(0) = Links.Add(FootingPoint(0), FootingPoint(1), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    FootingLink(1) = Links.Add(FootingPoint(1), FootingPoint(2), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    FootingLink(2) = Links.Add(FootingPoint(2), FootingPoint(3), FDOTSAUtilities.FormatCodes(BottomLinkCode, ","))
                    FootingLink(3) = Links.Add(FootingPoint(3), FootingPoint(0), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    Dim FootingShape As Shape = Shapes.Add(FootingLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                End If
            Else
                ' Half wall (1.25 feet) case
                Dim BarrierPoint(5) As Point
                ' Here the loop starts along the base instead of up the sloped side, which
                ' reorders which link is the base.
                Dim BarrierLink(5) As Link

                ' Add points
                BarrierPoint(0) = Points.Add(0, 0, FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' The base runs outward first, so point 1 is at offset 1.25 times Direction,
                ' elevation 0.
                BarrierPoint(1) = Points.Add(BarrierPoint(0).Offset + (BarrierWidth * Direction), BarrierPoint(0).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                BarrierPoint(2) = Points.Add(BarrierPoint(1).Offset, BarrierPoint(1).Elevation + (3 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' The faces climb back toward the origin. Subtracting 5/12 gives an offset of ≈
                ' 0.8333 at elevation ≈ 0.8333.
                BarrierPoint(3) = Points.Add(BarrierPoint(2).Offset - (5 / 12) * Direction, BarrierPoint(2).Elevation + (7 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' The upper face steps back 2.75/12 ≈ 0.2292 to an offset of ≈ 0.6042 at elevation
                ' ≈ 2.6667. That leaves a top width of ≈ 0.6042, against ≈ 0.6458 in the other
                ' half-wall branch.
                BarrierPoint(4) = Points.Add(BarrierPoint(3).Offset - (2.75 / 12) * Direction, BarrierPoint(3).Elevation + (22 / 12), FDOTSAUtilities.FormatCodes(PointCode, ","))
                ' Point 5 sits directly above the origin at full height, making the origin side a
                ' vertical face.
                BarrierPoint(5) = Points.Add(BarrierPoint(0).Offset, BarrierPoint(4).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))

                ' Add links
                BarrierLink(0) = Links.Add(BarrierPoint(0), BarrierPoint(1), FDOTSAUtilities.FormatCodes(If(FootingDepth = 0, BottomLinkCode, LinkCodeDefault), ","))
                BarrierLink(1) = Links.Add(BarrierPoint(1), BarrierPoint(2), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(2) = Links.Add(BarrierPoint(2), BarrierPoint(3), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(3) = Links.Add(BarrierPoint(3), BarrierPoint(4), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                BarrierLink(4) = Links.Add(BarrierPoint(4), BarrierPoint(5), FDOTSAUtilities.FormatCodes(TopLinkCode, ","))
                ' With no footing, the bottom code goes on the base link from point 0 to point 1.
                ' The closing link from point 5 to point 0 is the vertical face above the origin.
                If FootingDepth = 0 Then
                    BarrierLink(5) = Links.Add(BarrierPoint(5), BarrierPoint(0), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    Dim BarrierShape As Shape = Shapes.Add(BarrierLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                Else
                    ' With a footing, the base link already took LinkCodeDefault and the footing's
                    ' underside takes BottomLinkCode.
                    BarrierLink(5) = Links.Add(BarrierPoint(5), BarrierPoint(0), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    Dim BarrierShape As Shape = Shapes.Add(BarrierLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                    Dim FootingPoint(3) As Point
                    Dim FootingLink(3) As Link
                    ' The footing corners come from points 0 and 1, because the base spans those
                    ' points in this ordering.
                    FootingPoint(0) = Points.Add(BarrierPoint(0).Offset, BarrierPoint(0).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(1) = Points.Add(BarrierPoint(1).Offset, BarrierPoint(1).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(2) = Points.Add(FootingPoint(1).Offset, FootingPoint(1).Elevation - FootingDepth, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingPoint(3) = Points.Add(FootingPoint(0).Offset, FootingPoint(2).Elevation, FDOTSAUtilities.FormatCodes(PointCode, ","))
                    FootingLink(0) = Links.Add(FootingPoint(0), FootingPoint(1), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    FootingLink(1) = Links.Add(FootingPoint(1), FootingPoint(2), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    FootingLink(2) = Links.Add(FootingPoint(2), FootingPoint(3), FDOTSAUtilities.FormatCodes(BottomLinkCode, ","))
                    FootingLink(3) = Links.Add(FootingPoint(3), FootingPoint(0), FDOTSAUtilities.FormatCodes(LinkCodeDefault, ","))
                    ' The footing shape is added after the barrier shape, just as in the other
                    ' three profiles.
                    Dim FootingShape As Shape = Shapes.Add(FootingLink, FDOTSAUtilities.FormatCodes(BarrierShapeCode, ","))
                End If
            End If
        End If
    End Sub

#End Region

End Class

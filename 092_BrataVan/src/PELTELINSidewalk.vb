Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo

Public Class PELTELINSidewalk
    Inherits SATemplate

    Private Const Side As Integer = 0
    Private Const InsideSlope As Double = 0.02
    Private Const InsideWidth As Double = 3.0
    Private Const OutsideSlope As Double = 0.02
    Private Const OutsideWidth As Double = 2.0
    Private Const SidewalkDepth As Double = 0.33
    Private Const SidewalkWidth As Double = 5.0
    Private Const SidewalkSlope As Double = 0.02
    Private Const RailHeight As Double = 3.5

    Private Const DrawRail As Long = 0

    'point codes
    Private PointCodeTopInside As String = CodesSpecific.Codes.SidewalkIn.Code
    Private PointCodeTopOutside As String = CodesSpecific.Codes.SidewalkOut.Code
    Private PointCodeBackOfBottom As String = CodesSpecific.Codes.BSWK_Bottom.Code
    Private PointCodeRail As String = CodesSpecific.Codes.Rail.Code
    Private PointCodeEmpty As String = String.Empty
    'link codes
    Private LinkCodeTop As String = CodesSpecific.Codes.Top.Code & "," & CodesSpecific.Codes.Sidewalk.Code
    Private LinkCodeGround As String = CodesSpecific.Codes.Sod.Code & "," & CodesSpecific.Codes.Top.Code & "," & CodesSpecific.Codes.Datum.Code
    Private LinkCodeRemaining As String = CodesSpecific.Codes.Datum.Code & "," & CodesSpecific.Codes.Sidewalk.Code
    Private LinkCodeDatum As String = CodesSpecific.Codes.Datum.Code
    Private LinkCodeEmpty As String = String.Empty
    'shape codes
    Private ShapeCodeSidewalk As String = CodesSpecific.Codes.Sidewalk.Code
    Private ShapeCodeHandrail As String = CodesSpecific.Codes.Rail.Code

    ''' <summary>
    ''' Called when the user initially adds this subassembly to a corridor. Used to
    ''' establish basic properties.
    ''' </summary>
    ''' <param name="corridorState">An object describing the current corridor state. Contains
    ''' input parameters as specified in GetInputParameters, as well as providing methods for
    ''' adding output parameters and warning/error information.</param>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        'first do the base class
        MyBase.GetLogicalNamesImplement(corridorState)

        ' Targets are optional. When one is unset, the matching width or slope parameter is used
        ' as entered.
        Dim i As Autodesk.Civil.Runtime.ParamLongCollection = corridorState.ParamsLong
        Dim pi As Autodesk.Civil.Runtime.ParamLong = i.Add("FSWKOffsetTarget", ParamLogicalNameType.OffsetTarget)
        pi.DisplayName = "Front of Sidewalk"

        pi = i.Add("BSWKOffsetTarget", ParamLogicalNameType.OffsetTarget)
        pi.DisplayName = "Back of Sidewalk"

        pi = i.Add("FSWKProfileTarget", ParamLogicalNameType.ElevationTarget)
        pi.DisplayName = "Front of Sidewalk"

        pi = i.Add("BSWKProfileTarget", ParamLogicalNameType.ElevationTarget)
        pi.DisplayName = "Back of Sidewalk"

    End Sub

    ''' <summary>
    ''' Called when the corridor is to be generated. Establishes input parameters and targets.
    ''' </summary>
    ''' <param name="corridorState">An object describing the current corridor state. Contains
    ''' input parameters as specified in GetInputParameters, as well as providing methods for
    ''' adding output parameters and warning/error information.</param>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        'first do the base class
        MyBase.GetInputParametersImplement(corridorState)

        Dim d As Autodesk.Civil.Runtime.ParamDoubleCollection = corridorState.ParamsDouble
        Dim l As Autodesk.Civil.Runtime.ParamLongCollection = corridorState.ParamsLong
        Dim s As Autodesk.Civil.Runtime.ParamStringCollection = corridorState.ParamsString
        d.Add("InsideSlope", InsideSlope)
        d.Add("InsideWidth", InsideWidth)
        d.Add("OutsideSlope", OutsideSlope)
        d.Add("OutsideWidth", OutsideWidth)
        d.Add("SidewalkDepth", SidewalkDepth)
        d.Add("SidewalkWidth", SidewalkWidth)
        d.Add("SidewalkSlope", SidewalkSlope)
        d.Add("RailHeight", RailHeight)
        ' Side 0 builds toward positive offsets, and any other value mirrors the shape.
        l.Add("Side", Side)
        l.Add("DrawRail", DrawRail)
        ' The back-of-bottom point code, the rail point code and the datum link code are not
        ' offered as parameters. Those points and links always carry only the built-in codes.
        s.Add("PointCodeTopInside", PointCodeTopInside)
        s.Add("PointCodeTopOutside", PointCodeTopOutside)
        'link codes
        s.Add("LinkCodeTop", LinkCodeTop)
        s.Add("LinkCodeGround", LinkCodeGround)
        s.Add("LinkCodeRemaining", LinkCodeRemaining)
        'shape codes
        s.Add("ShapeCodeSidewalk", ShapeCodeSidewalk)
        s.Add("ShapeCodeHandrail", ShapeCodeHandrail)

    End Sub

    ''' <summary>
    ''' Called before generation or post-edit of a corridor. Establishes output parameters.
    ''' </summary>
    ''' <param name="corridorState">An object describing the current corridor state. Contains
    ''' input parameters as specified in GetInputParameters, as well as providing methods for
    ''' adding output parameters and warning/error information.</param>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        'first do the base class
        MyBase.GetOutputParametersImplement(corridorState)

    End Sub

    ''' <summary>
    ''' Called for each frame during corridor generation.
    ''' </summary>
    ''' <param name="corridorState">An object describing the current corridor state. Contains
    ''' input parameters as specified in GetInputParameters, as well as providing methods for
    ''' adding output parameters and warning/error information.</param>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        'retrieve useful components from the state object
        Dim d As Autodesk.Civil.Runtime.ParamDoubleCollection = corridorState.ParamsDouble
        Dim l As Autodesk.Civil.Runtime.ParamLongCollection = corridorState.ParamsLong
        Dim s As Autodesk.Civil.Runtime.ParamStringCollection = corridorState.ParamsString

        Dim points As PointCollection = corridorState.Points
        Dim links As LinkCollection = corridorState.Links
        Dim shapes As Autodesk.Civil.DatabaseServices.ShapeCollection = corridorState.Shapes

        Dim o As Autodesk.Civil.Runtime.ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        Dim e As Autodesk.Civil.Runtime.ParamElevationTargetCollection = corridorState.ParamsElevationTarget

        'hard code specific behavior regarding targets here
        Dim DrawWhenDependentOnSomethingIsFalse As Boolean = False

        'retrieve user inputs
        Dim Side As Integer
        ' Each read falls back to the class constant when the parameter cannot be read. Locals
        ' shadow the constants and fields of the same name, so the fallbacks must stay qualified
        ' with PELTELINSidewalk. or Me.
        Try
            Side = l.Value("Side")
        Catch ex As Exception
            Side = PELTELINSidewalk.Side
        End Try
        Dim sideChar As Integer
        ' Side 0 builds toward positive offsets. Any other value mirrors every point to negative
        ' offsets, so sideChar multiplies every horizontal distance below.
        If Side = 0 Then
            sideChar = 1
        Else
            sideChar = -1
        End If
        Dim InsideSlope As Double
        Try
            InsideSlope = d.Value("InsideSlope")
        Catch ex As Exception
            InsideSlope = PELTELINSidewalk.InsideSlope
        End Try
        Dim InsideWidth As Double
        Try
            InsideWidth = d.Value("InsideWidth")
        Catch ex As Exception
            InsideWidth = PELTELINSidewalk.InsideWidth
        End Try
        Dim OutsideSlope As Double
        Try
            OutsideSlope = d.Value("OutsideSlope")
        Catch ex As Exception
            OutsideSlope = PELTELINSidewalk.OutsideSlope
        End Try
        Dim OutsideWidth As Double
        Try
            OutsideWidth = d.Value("OutsideWidth")
        Catch ex As Exception
            OutsideWidth = PELTELINSidewalk.OutsideWidth
        End Try
        Dim SidewalkDepth As Double
        Try
            SidewalkDepth = d.Value("SidewalkDepth")
        Catch ex As Exception
            SidewalkDepth = PELTELINSidewalk.SidewalkDepth
        End Try
        Dim SidewalkWidth As Double
        Try
            SidewalkWidth = d.Value("SidewalkWidth")
        Catch ex As Exception
            SidewalkWidth = PELTELINSidewalk.SidewalkWidth
        End Try
        Dim SidewalkSlope As Double
        Try
            SidewalkSlope = d.Value("SidewalkSlope")
        Catch ex As Exception
            SidewalkSlope = PELTELINSidewalk.SidewalkSlope
        End Try
        Dim RailHeight As Double
        Try
            RailHeight = d.Value("RailHeight")
        Catch ex As Exception
            RailHeight = PELTELINSidewalk.RailHeight
        End Try
        Dim DrawRail As Integer
        Try
            DrawRail = l.Value("DrawRail")
        Catch ex As Exception
            DrawRail = PELTELINSidewalk.DrawRail
        End Try
        'point codes
        Dim PointCodeTopInside As String
        ' The user's code comes first and the built-in code is appended after a comma. FormatCodes
        ' later splits on that comma, so a point carries both. If the read throws, only the
        ' built-in code is kept.
        Try
            PointCodeTopInside = s.Value("PointCodeTopInside") & "," & Me.PointCodeTopInside
        Catch ex As Exception
            PointCodeTopInside = Me.PointCodeTopInside
        End Try
        Dim PointCodeTopOutside As String
        Try
            PointCodeTopOutside = s.Value("PointCodeTopOutside") & "," & Me.PointCodeTopOutside
        Catch ex As Exception
            PointCodeTopOutside = Me.PointCodeTopOutside
        End Try
        'link codes
        Dim LinkCodeTop As String
        Try
            LinkCodeTop = s.Value("LinkCodeTop") & "," & Me.LinkCodeTop
        Catch ex As Exception
            LinkCodeTop = Me.LinkCodeTop
        End Try
        Dim LinkCodeGround As String
        Try
            LinkCodeGround = s.Value("LinkCodeGround") & "," & Me.LinkCodeGround
        Catch ex As Exception
            LinkCodeGround = Me.LinkCodeGround
        End Try
        Dim LinkCodeRemaining As String
        Try
            LinkCodeRemaining = s.Value("LinkCodeRemaining") & "," & Me.LinkCodeRemaining
        Catch ex As Exception
            LinkCodeRemaining = Me.LinkCodeRemaining
        End Try
        'shape codes
        Dim ShapeCodeSidewalk As String
        Try
            ShapeCodeSidewalk = s.Value("ShapeCodeSidewalk") & "," & Me.ShapeCodeSidewalk
        Catch ex As Exception
            ShapeCodeSidewalk = Me.ShapeCodeSidewalk
        End Try
        Dim ShapeCodeHandrail As String
        Try
            ShapeCodeHandrail = s.Value("ShapeCodeHandrail") & "," & Me.ShapeCodeHandrail
        Catch ex As Exception
            ShapeCodeHandrail = Me.ShapeCodeHandrail
        End Try

        'set control variables for essential targets to false
        Dim InsideOffsetTargetInitialized As Boolean = False
        Dim OutsideOffsetTargetInitialized As Boolean = False
        Dim InsideElevationTargetInitialized As Boolean = False

        'resolve targets when not in layout mode
        If corridorState.Mode <> CorridorMode.Layout Then
            'retrieve the relevant alignment and station
            Dim myAlignment As New Autodesk.Civil.DatabaseServices.PointInMem
            Dim myAlignmentObjectID As Autodesk.AutoCAD.DatabaseServices.ObjectId
            FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, myAlignmentObjectID, myAlignment)
            Dim wdtb As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = wdtb.TransactionManager
            Dim myAlignmentObject As Autodesk.Civil.DatabaseServices.Alignment
            myAlignmentObject = tm.GetObject(myAlignmentObjectID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False)

            'Set an alternate working object for targeting
            Dim wto As Autodesk.Civil.DatabaseServices.WidthOffsetTarget = Nothing

            'base InsideOffset of sidewalk on target because the user has to give a lane width, and then the sidewalk subassembly computes the 
            'InsideOffset.  If the user only knows his InsideOffset, then he can target it.

            Dim Offset As Double
            Dim Station As Double
            Dim SlopeOrDiameter As Double
            'InsideOffset of Sidewalk
            Dim CalculatedOffset As Double
            Dim CalculatedOffsetOut As Double
            'first try to establish FSWKOffsetTarget
            Try
                wto = o.Value("FSWKOffsetTarget")
                If Not wto Is Nothing Then
                    If FDOTSAUtilities.CalcAlignmentOffsetToThisAlignment(myAlignmentObjectID, myAlignment.Station, wto, Side, Offset, Station, SlopeOrDiameter) Then
                        CalculatedOffset = Offset
                        InsideOffsetTargetInitialized = True
                    Else
                        FDOTSAUtilities.RecordWarning(corridorState, CorridorError.TargetsFailed, "Target object not found (FSWKOffsetTarget).", "PELTELIN Sidewalk Subassembly")
                    End If
                End If
            Catch ex As Exception
            End Try

            'then try to establish BSWKOffsetTarget
            Try
                wto = o.Value("BSWKOffsetTarget")
                If Not wto Is Nothing Then
                    If FDOTSAUtilities.CalcAlignmentOffsetToThisAlignment(myAlignmentObjectID, myAlignment.Station, wto, Side, Offset, Station, SlopeOrDiameter) Then
                        CalculatedOffsetOut = Offset
                        OutsideOffsetTargetInitialized = True
                    Else
                        FDOTSAUtilities.RecordWarning(corridorState, CorridorError.TargetsFailed, "Target object not found (BSWKOffsetTarget).", "PELTELIN Sidewalk Subassembly")
                    End If
                End If
            Catch ex As Exception
            End Try

            ' With only the front target, InsideWidth becomes the distance from the origin to the
            ' target. Math.Abs makes it a distance, and sideChar puts the sign back. Example:
            ' target at 9.0 with origin at 4.0 gives 5.0.
            If InsideOffsetTargetInitialized = True And OutsideOffsetTargetInitialized = False Then InsideWidth = Math.Abs(CalculatedOffset - myAlignment.Offset)
            ' With only the back target, the walk keeps its entered width and the inside slope
            ' absorbs the rest. Example: back target at 12.0, origin at 4.0 and width 5.0 give an
            ' InsideWidth of 8.0 - 5.0 = 3.0.
            If OutsideOffsetTargetInitialized = True And InsideOffsetTargetInitialized = False Then
                Dim outFromAct As Double = Math.Abs(CalculatedOffsetOut - myAlignment.Offset)
                InsideWidth = outFromAct - SidewalkWidth
            End If
            ' With both targets, both widths come from them. Example: front at 7.0, back at 12.0
            ' and origin at 4.0 give InsideWidth 3.0 and SidewalkWidth 5.0.
            If OutsideOffsetTargetInitialized = True And InsideOffsetTargetInitialized = True Then
                InsideWidth = Math.Abs(CalculatedOffset - myAlignment.Offset)
                SidewalkWidth = Math.Abs(CalculatedOffsetOut - CalculatedOffset)
            End If

            ' The profile targets are read after the offset targets because the slope below
            ' divides by SidewalkWidth, which the offset targets may just have changed.
            Dim sideWalkElev As Double

            Dim pi As Autodesk.Civil.DatabaseServices.SlopeElevationTarget = Nothing
            Try
                pi = e.Value("FSWKProfileTarget")
                If Not pi Is Nothing Then
                    Try
                        ' The rise is measured from the origin elevation and spread over InsideWidth,
                        ' so the front top point meets the target. Example: a target 0.25 above the
                        ' origin with an inside width of 5.0 gives an inside slope of 0.05.
                        sideWalkElev = pi.GetElevation(myAlignmentObjectID, myAlignment.Station, Side) - myAlignment.Elevation
                        InsideSlope = sideWalkElev / InsideWidth
                    Catch ex As Exception
                        ' If a set target cannot give an elevation, the error is recorded and the
                        ' sub exits, so nothing is drawn for this frame.
                        FDOTSAUtilities.RecordError(corridorState, CType(&H80040010, CorridorError), "Unable to Compute Elevation Target (FSWKProfileTarget).", "PELTELIN Sidewalk Subassembly")
                        Exit Sub
                    End Try
                End If
            Catch ex As Exception
            End Try
            Try
                ' This runs after the front target, so when both profile targets are set the walk
                ' slope runs from the front target to the back one.
                pi = e.Value("BSWKProfileTarget")
                If Not pi Is Nothing Then
                    Try
                        sideWalkElev = pi.GetElevation(myAlignmentObjectID, myAlignment.Station, Side) - myAlignment.Elevation
                        SidewalkSlope = (sideWalkElev - InsideWidth * InsideSlope) / SidewalkWidth
                    Catch ex As Exception
                        FDOTSAUtilities.RecordError(corridorState, CType(&H80040010, CorridorError), "Unable to Compute Elevation Target (BSWKProfileTarget).", "PELTELIN Sidewalk Subassembly")
                        Exit Sub
                    End Try
                End If
            Catch ex As Exception
            End Try
        End If

        ' DrawWhenDependentOnSomethingIsFalse is always False here, so only DrawRail > 0 selects
        ' the railed layout. DrawRail defaults to 0, so there is no rail unless the user asks for
        ' one.
        If DrawRail > 0 Or DrawWhenDependentOnSomethingIsFalse Then
            '----------------------------------------
            'calc points

            'form shapes
            Dim sidewalkArray(5) As Autodesk.Civil.DatabaseServices.Point
            Dim sidewalkLinksArray(7) As Autodesk.Civil.DatabaseServices.Link
            Dim sidewalkShapeArray(5) As Autodesk.Civil.DatabaseServices.Link
            sidewalkArray(0) = points.Add(0.0, 0.0, PointCodeEmpty)
            ' Worked with the defaults on Side 0: the front top sits at (3.0, 0.06), the back top
            ' at (8.0, 0.16) and the outer slope end at (10.0, 0.20).
            sidewalkArray(1) = points.Add(InsideWidth * sideChar, InsideWidth * InsideSlope, FDOTSAUtilities.FormatCodes(PointCodeTopInside, ","))
            sidewalkArray(2) = points.Add(sidewalkArray(1).Offset + SidewalkWidth * sideChar, sidewalkArray(1).Elevation + SidewalkWidth * SidewalkSlope, FDOTSAUtilities.FormatCodes(PointCodeTopOutside, ","))
            sidewalkArray(3) = points.Add(sidewalkArray(2).Offset + OutsideWidth * sideChar, sidewalkArray(2).Elevation + OutsideWidth * OutsideSlope, PointCodeEmpty)
            ' The base points hang SidewalkDepth straight below the two top edges, so the bottom
            ' follows the walk slope. Defaults give (3.0, -0.27) and (8.0, -0.17).
            sidewalkArray(4) = points.Add(sidewalkArray(1).Offset, sidewalkArray(1).Elevation - SidewalkDepth, PointCodeEmpty)
            sidewalkArray(5) = points.Add(sidewalkArray(2).Offset, sidewalkArray(2).Elevation - SidewalkDepth, PointCodeEmpty)
            Dim sidewalkShape As Autodesk.Civil.DatabaseServices.Shape
            Dim sidewalkArray2(3) As Autodesk.Civil.DatabaseServices.Point
            Dim nudgeDown As Double
            Dim backOfBottomNudge As Double = 0.75
            ' With the default depth, nudgeDown = 1.0 - 0.33 + 0.75 = 1.42. It uses the literal
            ' 0.75, so changing backOfBottomNudge does not change nudgeDown.
            nudgeDown = 1.0 - SidewalkDepth + 0.75 'extend the link to the datum (back of 1.0 from original datum)

            sidewalkArray2(0) = sidewalkArray(5) 'start with point from top of sidewalk for fall
            ' In this layout the back face drops a fixed 1.0 below the back top edge, whatever
            ' SidewalkDepth is. With the defaults that point is at (8.0, -0.84).
            sidewalkArray2(1) = points.Add(sidewalkArray(2).Offset, sidewalkArray(2).Elevation - 1.0, _
                FDOTSAUtilities.FormatCodes(PointCodeBackOfBottom, ","))
            ' This point steps 0.75 back toward the inside along the walk slope. Defaults give
            ' (7.25, -0.855).
            sidewalkArray2(2) = points.Add(sidewalkArray2(1).Offset - backOfBottomNudge * sideChar, sidewalkArray2(1).Elevation - SidewalkSlope * backOfBottomNudge, PointCodeEmpty)
            ' This point steps nudgeDown inward from the back base point along the walk slope.
            ' Defaults give (6.58, -0.198).
            sidewalkArray2(3) = points.Add(sidewalkArray2(0).Offset - nudgeDown * sideChar, sidewalkArray2(0).Elevation - SidewalkSlope * nudgeDown, PointCodeEmpty)

            'associate links to these points

            sidewalkLinksArray(0) = links.Add(sidewalkArray(0), sidewalkArray(1), FDOTSAUtilities.FormatCodes(LinkCodeGround, ","))
            sidewalkLinksArray(1) = links.Add(sidewalkArray(1), sidewalkArray(2), FDOTSAUtilities.FormatCodes(LinkCodeTop, ","))
            sidewalkLinksArray(2) = links.Add(sidewalkArray(2), sidewalkArray(3), FDOTSAUtilities.FormatCodes(LinkCodeGround, ","))
            sidewalkLinksArray(3) = links.Add(sidewalkArray(1), sidewalkArray(4), FDOTSAUtilities.FormatCodes(LinkCodeRemaining, ","))
            sidewalkLinksArray(4) = links.Add(sidewalkArray(2), sidewalkArray2(1), FDOTSAUtilities.FormatCodes(LinkCodeRemaining, ","))
            sidewalkLinksArray(5) = links.Add(sidewalkArray(4), sidewalkArray2(3), FDOTSAUtilities.FormatCodes(LinkCodeRemaining, ","))
            sidewalkLinksArray(6) = links.Add(sidewalkArray2(3), sidewalkArray2(2), FDOTSAUtilities.FormatCodes(LinkCodeDatum, ","))
            sidewalkLinksArray(7) = links.Add(sidewalkArray2(2), sidewalkArray2(1), FDOTSAUtilities.FormatCodes(LinkCodeDatum, ","))

            'Traverse around the sidewalk length in order as you build the link array - trick #1
            sidewalkShapeArray(0) = sidewalkLinksArray(1)
            ' Shape links must be listed in perimeter order: top, back face, the two datum links,
            ' the base link, then the front face. The list closes at the front top point.
            ' Reordering them breaks the closed loop.
            sidewalkShapeArray(1) = sidewalkLinksArray(4)
            sidewalkShapeArray(2) = sidewalkLinksArray(7)
            sidewalkShapeArray(3) = sidewalkLinksArray(6)
            sidewalkShapeArray(4) = sidewalkLinksArray(5)
            sidewalkShapeArray(5) = sidewalkLinksArray(3)

            'finish by drawing the shape 
            sidewalkShape = shapes.Add(sidewalkShapeArray, FDOTSAUtilities.FormatCodes(ShapeCodeSidewalk, ","))

            'form handrail shape
            Dim railArray(4) As Autodesk.Civil.DatabaseServices.Point
            Dim railLinksArray(3) As Autodesk.Civil.DatabaseServices.Link
            Dim railShape As Autodesk.Civil.DatabaseServices.Shape
            ' The rail centre sits railBacking back from the back top edge toward the inside,
            ' following the walk slope. Defaults put it at (7.625, 0.1525).
            Dim railBacking As Double = 0.375
            Dim railPostHeight As Double = RailHeight
            ' 2.375 / 12 is about 0.198. Half of it is laid on each side of the rail centre along
            ' the walk slope.
            Dim railThickness As Double = 2.375 / 12

            railArray(0) = points.Add(sidewalkArray(2).Offset - railBacking * sideChar, sidewalkArray(2).Elevation - railBacking * SidewalkSlope, FDOTSAUtilities.FormatCodes(PointCodeRail, ","))
            railArray(1) = points.Add(railArray(0).Offset + railThickness / 2 * sideChar, railArray(0).Elevation + railThickness / 2 * SidewalkSlope, PointCodeEmpty)
            railArray(2) = points.Add(railArray(0).Offset - railThickness / 2 * sideChar, railArray(0).Elevation - railThickness / 2 * SidewalkSlope, PointCodeEmpty)
            ' The two top corners share one elevation, RailHeight above the inner foot, so the top
            ' of the rail is level even though the feet follow the slope.
            railArray(3) = points.Add(railArray(2).Offset, railArray(2).Elevation + railPostHeight, PointCodeEmpty)
            railArray(4) = points.Add(railArray(1).Offset, railArray(3).Elevation, PointCodeEmpty)

            'associate links to these points
            railLinksArray(0) = links.Add(railArray(1), railArray(2), LinkCodeEmpty)
            railLinksArray(1) = links.Add(railArray(2), railArray(3), LinkCodeEmpty)
            railLinksArray(2) = links.Add(railArray(3), railArray(4), LinkCodeEmpty)
            railLinksArray(3) = links.Add(railArray(4), railArray(1), LinkCodeEmpty)

            'finish by drawing the shape 
            railShape = shapes.Add(railLinksArray, FDOTSAUtilities.FormatCodes(ShapeCodeHandrail, ","))
            ' Exiting here keeps the plain sidewalk below from being drawn a second time over the
            ' railed one.
            Exit Sub
        End If
        '----------------------------------------
        'calc points

        'form shapes
        Dim onlySidewalk(5) As Autodesk.Civil.DatabaseServices.Point
        Dim sidewalkLinks(5) As Autodesk.Civil.DatabaseServices.Link
        Dim sidewalkShape2(3) As Autodesk.Civil.DatabaseServices.Link
        onlySidewalk(0) = points.Add(0.0, 0.0, PointCodeEmpty)
        onlySidewalk(1) = points.Add(InsideWidth * sideChar, InsideWidth * InsideSlope, FDOTSAUtilities.FormatCodes(PointCodeTopInside, ","))
        onlySidewalk(2) = points.Add(onlySidewalk(1).Offset + SidewalkWidth * sideChar, onlySidewalk(1).Elevation + SidewalkWidth * SidewalkSlope, FDOTSAUtilities.FormatCodes(PointCodeTopOutside, ","))
        onlySidewalk(3) = points.Add(onlySidewalk(2).Offset + OutsideWidth * sideChar, onlySidewalk(2).Elevation + OutsideWidth * OutsideSlope, PointCodeEmpty)
        onlySidewalk(4) = points.Add(onlySidewalk(1).Offset, onlySidewalk(1).Elevation - SidewalkDepth, PointCodeEmpty)
        onlySidewalk(5) = points.Add(onlySidewalk(2).Offset, onlySidewalk(2).Elevation - SidewalkDepth, PointCodeEmpty)

        'associate links to these points
        sidewalkLinks(0) = links.Add(onlySidewalk(0), onlySidewalk(1), FDOTSAUtilities.FormatCodes(LinkCodeGround, ","))
        sidewalkLinks(1) = links.Add(onlySidewalk(1), onlySidewalk(2), FDOTSAUtilities.FormatCodes(LinkCodeTop, ","))
        sidewalkLinks(2) = links.Add(onlySidewalk(2), onlySidewalk(3), FDOTSAUtilities.FormatCodes(LinkCodeGround, ","))
        sidewalkLinks(3) = links.Add(onlySidewalk(1), onlySidewalk(4), FDOTSAUtilities.FormatCodes(LinkCodeRemaining, ","))
        sidewalkLinks(4) = links.Add(onlySidewalk(2), onlySidewalk(5), FDOTSAUtilities.FormatCodes(LinkCodeRemaining, ","))
        sidewalkLinks(5) = links.Add(onlySidewalk(4), onlySidewalk(5), FDOTSAUtilities.FormatCodes(LinkCodeRemaining, ","))
        'Traverse around the sidewalk length in order as you build the link array - trick #1
        sidewalkShape2(0) = sidewalkLinks(1)
        ' Perimeter order: top, back face, bottom, front face, ending back at the front top point.
        sidewalkShape2(1) = sidewalkLinks(4)
        sidewalkShape2(2) = sidewalkLinks(5)
        sidewalkShape2(3) = sidewalkLinks(3)

        'finish by drawing the shape 
        Dim justSidewalkShape As Autodesk.Civil.DatabaseServices.Shape = shapes.Add(sidewalkShape2, FDOTSAUtilities.FormatCodes(ShapeCodeSidewalk, ","))
    End Sub

End Class

' Builds a barrier wall cross-section for a corridor: it registers input parameters and a
' top-of-wall elevation target, then on each draw reads them back, falling back to the defaults
' for any parameter whose read fails. DrawImplement stores the corridor's point, link and shape
' collections and the resolved dimensions in instance fields, and may lower wallHeight so the wall
' top meets a target profile. It then hands off to one of two drawing routines. Each routine
' chains points by offset and elevation from a local origin and closes them with links into one
' coded shape; the capped variant can add a second rectangular wall shape. The fields must be
' filled by DrawImplement before either routine runs.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo

''' <summary>
''' The parameter names registered here must match the names read in DrawImplement exactly; a
''' mismatch yields the default through the Catch blocks rather than an error.
''' </summary>
Public Class SybeRel
    Inherits SATemplate
    ''' <summary>
    ''' Only a Side value of 1 mirrors the section; 0 and any other value keep offsets positive.
    ''' </summary>
    Private Const SideDefault As Integer = 0
    Private Const InsertionPointDefault As Integer = 0
    ''' <summary>
    ''' A value of 0 selects DrawWithCap; any other value selects DrawWithoutCap.
    ''' </summary>
    Private Const IncludeCapDefault As Integer = 0
    ''' <summary>
    ''' A value of 0 adds the attached wall shape; only DrawWithCap checks this setting.
    ''' </summary>
    Private Const IncludeSheetWallDefault As Integer = 0
    ''' <summary>
    ''' Used when WallHeight can't be read; the profile logic in DrawImplement can lower this height
    ''' but never raise it.
    ''' </summary>
    Private Const WallHeightDefault As Double = 5.0 / 12.0
    Private Const WallTopThicknessDefault As Double = 31.0 / 48.0
    ''' <summary>
    ''' Both drawing routines use this constant directly for the rise from pt(2) to pt(3); only the
    ''' depth below pt(0) comes from the FootingDepth field.
    ''' </summary>
    Private Const FootingDepthDefault As Double = 1.5
    Private Const CapTopThicknessDefault As Double = 5.0 / 12.0
    Private Const CapBackHeightDefault = 0.75
    Private Const CapBackThicknessDefault As Double = 0.5
    Private Const AttachedWallThicknessDefault As Double = 0.5
    ''' <summary>
    ''' Measured down from pt(1) to the bottom of the attached wall; with the defaults that gives
    ''' 0.25 - 8 = -7.75.
    ''' </summary>
    Private Const AttachedWallPenetrationDefault As Double = 8.0

    Private ReadOnly PointCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    Private ReadOnly BarrierLinkCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    Private ReadOnly TopLinkCodeDefault As String = CodesSpecific.Codes.Top.Code
    Private ReadOnly BottomLinkCodeDefault As String = CodesSpecific.Codes.Datum.Code
    Private ReadOnly BarrierShapeCodeDefault As String = CodesSpecific.Codes.Barrier.Code
    Private ReadOnly AttachedWallPointCodeDefault As String = CodesSpecific.Codes.Wall.Code
    Private ReadOnly AttachedWallLinkCodeDefault As String = "" 'don't want any codes by default because we are drawing only wall here
    Private ReadOnly AttachedWallShapeCodeDefault As String = CodesSpecific.Codes.Wall.Code
    ''' <summary>
    ''' Set at the start of each DrawImplement and shared with both drawing routines, which add
    ''' their geometry to these collections.
    ''' </summary>
    Dim corridorPoints As PointCollection
    Dim corridorLinks As LinkCollection
    Dim corridorShapes As ShapeCollection
    ''' <summary>
    ''' Re-read from the parameter on every draw, so a height lowered by the profile at one station
    ''' is not carried to the next.
    ''' </summary>
    Dim wallHeight As Double
    Dim pointCode, barrierLinkCode, topLinkCode, bottomLinkCode, barrierShapeCode As String
    Dim attachedWallPointCode As String
    Dim attachedWallLinkCode As String
    Dim attachedWallShapeCode As String
    Dim wallTopThickness, FootingDepth, capTopThickness, capBackHeight, capBackThickness, attachedWallThickness, attachedWallPenetration As Double
    ''' <summary>
    ''' Each name and default registered here is read back under the same name in DrawImplement.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As CorridorState)
        Dim daddDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim daddLong As ParamLongCollection = corridorState.ParamsLong
        Dim daddString As ParamStringCollection = corridorState.ParamsString
        daddLong.Add("Side", SideDefault)
        daddLong.Add("InsertionPoint", InsertionPointDefault)
        daddLong.Add("IncludeCap", IncludeCapDefault)
        daddLong.Add("IncludeSheetWall", IncludeSheetWallDefault)
        daddDouble.Add("WallHeight", WallHeightDefault)
        daddDouble.Add("WallTopThickness", WallTopThicknessDefault)
        daddDouble.Add("FootingDepth", FootingDepthDefault)
        daddDouble.Add("CapTopThickness", CapTopThicknessDefault)
        daddDouble.Add("CapBackHeight", CapBackHeightDefault)
        daddDouble.Add("CapBackThickness", CapBackThicknessDefault)
        daddDouble.Add("AttachedWallThickness", AttachedWallThicknessDefault)
        daddDouble.Add("AttachedWallPenetration", AttachedWallPenetrationDefault)
        daddString.Add("PointCode", PointCodeDefault)
        daddString.Add("TopLinkCode", TopLinkCodeDefault)
        daddString.Add("BarrierLinkCode", BarrierLinkCodeDefault)
        daddString.Add("BottomLinkCode", BottomLinkCodeDefault)
        daddString.Add("BarrierShapeCode", BarrierShapeCodeDefault)
        daddString.Add("AttachedWallPointCode", AttachedWallPointCodeDefault)
        daddString.Add("AttachedWallLinkCode", AttachedWallLinkCodeDefault)
        daddString.Add("AttachedWallShapeCode", AttachedWallShapeCodeDefault)
    End Sub

    ''' <summary>
    ''' Runs the base registration first, then adds WallTopControlElevation, which DrawImplement
    ''' looks up by that same name among the elevation targets.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        Dim daddLong As ParamLongCollection = corridorState.ParamsLong
        Dim daElevationTarget As ParamLong = daddLong.Add("WallTopControlElevation", 5)
        daElevationTarget.DisplayName = "Top of Wall Profile"

    End Sub
    ''' <summary>
    ''' Resolves every parameter, adjusts wallHeight against the target profile outside Layout mode,
    ''' and then draws; the fields it sets here are the only inputs the drawing routines see.
    ''' </summary>
    Protected Overrides Sub DrawImplement(corridorState As CorridorState)
        'initialize variables
        Dim daddLong As ParamLongCollection = corridorState.ParamsLong
        Dim daddDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim daddString As ParamStringCollection = corridorState.ParamsString
        corridorPoints = corridorState.Points
        corridorLinks = corridorState.Links
        corridorShapes = corridorState.Shapes
        Dim daTargets As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim side As Integer
        Dim insertion, includePileWall As Long
        Dim baseBarrierHeight As Double
        Dim includeCap As Long
        Dim flip As Integer
        Dim impliedAlignment As ObjectId
        Dim origin As PointInMem
        Dim wallTopControlElevation As Double
        'Get user input parameters
        Try
            ' Every read below follows the same pattern: if Value throws, the matching default is
            ' used and drawing continues.
            side = daddLong.Value("Side")
        Catch
            side = SideDefault 'RIGHT
        End Try
        ' flip multiplies every horizontal step in the drawing routines, so a value of -1 mirrors
        ' the section about the origin.
        flip = 1
        If side = 1 Then
            flip = -1
        End If
        Try
            insertion = daddLong.Value("InsertionPoint")
        Catch
            insertion = InsertionPointDefault           ' Bottom of footing
        End Try
        Try
            includeCap = daddLong.Value("IncludeCap")
        Catch ex As Exception
            includeCap = IncludeCapDefault
        End Try
        Try
            includePileWall = daddLong.Value("IncludeSheetWall")
        Catch ex As Exception
            includePileWall = IncludeSheetWallDefault
        End Try
        Try
            wallHeight = daddDouble.Value("WallHeight")
        Catch ex As Exception
            wallHeight = WallHeightDefault
        End Try
        Try
            wallTopThickness = daddDouble.Value("WallTopThickness")
        Catch ex As Exception
            wallTopThickness = WallTopThicknessDefault
        End Try
        Try
            FootingDepth = daddDouble.Value("FootingDepth")
        Catch ex As Exception
            FootingDepth = FootingDepthDefault
        End Try
        Try
            capTopThickness = daddDouble.Value("CapTopThickness")
        Catch ex As Exception
            capTopThickness = CapTopThicknessDefault
        End Try
        Try
            capBackHeight = daddDouble.Value("CapBackHeight")
        Catch ex As Exception
            capBackHeight = CapBackHeightDefault
        End Try
        Try
            capBackThickness = daddDouble.Value("CapBackThickness")
        Catch ex As Exception
            capBackThickness = CapBackThicknessDefault
        End Try
        Try
            attachedWallThickness = daddDouble.Value("AttachedWallThickness")
        Catch ex As Exception
            attachedWallThickness = AttachedWallThicknessDefault
        End Try
        Try
            attachedWallPenetration = daddDouble.Value("AttachedWallPenetration")
        Catch ex As Exception
            attachedWallPenetration = AttachedWallPenetrationDefault
        End Try
        Try
            pointCode = daddString.Value("PointCode")
        Catch ex As Exception
            pointCode = PointCodeDefault
        End Try
        Try
            barrierLinkCode = daddString.Value("BarrierLinkCode")
        Catch ex As Exception
            barrierLinkCode = BarrierLinkCodeDefault
        End Try
        Try
            topLinkCode = daddString.Value("TopLinkCode")
        Catch ex As Exception
            topLinkCode = TopLinkCodeDefault
        End Try
        Try
            bottomLinkCode = daddString.Value("BottomLinkCode")
        Catch ex As Exception
            bottomLinkCode = BottomLinkCodeDefault
        End Try
        Try
            ' The user's shape code is always followed by the default barrier code; if the read
            ' fails, only the default is used.
            barrierShapeCode = daddString.Value("BarrierShapeCode") + "," & BarrierShapeCodeDefault
        Catch ex As Exception
            barrierShapeCode = BarrierShapeCodeDefault
        End Try
        Try
            attachedWallPointCode = daddString.Value("AttachedWallPointCode")
        Catch ex As Exception
            attachedWallPointCode = AttachedWallPointCodeDefault
        End Try
        Try
            attachedWallLinkCode = daddString.Value("AttachedWallLinkCode")
        Catch ex As Exception
            attachedWallLinkCode = AttachedWallLinkCodeDefault
        End Try
        Try
            attachedWallShapeCode = daddString.Value("AttachedWallShapeCode")
        Catch ex As Exception
            attachedWallShapeCode = AttachedWallShapeCodeDefault
        End Try

        'We recalculate the wall height so the sheet pile wall doesn't sit above the top of wall profile
        'That means we have to check if there is an elevation target.  If the user doesn't code the superelevation transition sub
        'Then the target won't be there so we can't see the data brush
        baseBarrierHeight = 1.0 / 3.0 * 7
        origin = New PointInMem
        wallTopControlElevation = 0
        ' In Layout mode the profile is skipped and wallHeight stays at the parameter value.
        If corridorState.Mode <> CorridorMode.Layout Then
            'Get first alignment and the elevation target, assuming we can
            FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, impliedAlignment, origin)
            Dim hasElevationTarget As Boolean = False
            Dim wallTopControlProfile As SlopeElevationTarget = Nothing
            Try
                ' If no target is assigned, the read throws and wallTopControlProfile stays
                ' Nothing, so the height check below is skipped.
                wallTopControlProfile = daTargets.Value("WallTopControlElevation")
            Catch ex As Exception
                'means there is not an elevation target
                'Do nothing, continue
            End Try
            'Some feature lines are created with just an elevation point.
            'In this case, the slope elevation target is nonexistent.
            If wallTopControlProfile IsNot Nothing Then
                'To obtain the elevation from a fixed slope target, we need to use the GetElevation method
                'from the slope elevation target, not to be confused with the .GetElevation() from the feature line point
                'which is totally different.
                Try
                    ' A station outside the profile's range throws here and leaves
                    ' hasElevationTarget False, so wallHeight is kept.
                    wallTopControlElevation = wallTopControlProfile.GetElevation(impliedAlignment, corridorState.CurrentStation)
                    hasElevationTarget = True
                Catch ex As Exception
                    'This means it is outside of the bounds of the profile
                    'We just want to do nothing and not use this
                End Try
            End If
            If hasElevationTarget Then
                ' Because pt(4) sits wallHeight above the origin, this is the height that puts the
                ' wall top on the profile; example: a profile at 105.0 over an origin at 100.0
                ' gives 5.0.
                Dim potentialWallHeight As Double = wallTopControlElevation - origin.Elevation
                If potentialWallHeight > 0 Then
                    ' The height is only ever lowered: with WallHeight 6 and a potential of 5,
                    ' wallHeight becomes 5, while a potential of 7 leaves 6 unchanged.
                    If potentialWallHeight < wallHeight Then
                        If potentialWallHeight > baseBarrierHeight Then
                            wallHeight = potentialWallHeight
                        Else
                            ' The tiny margin keeps wallHeight - baseBarrierHeight above zero,
                            ' so pt(4) stays strictly above pt(3) and link ln(3) never
                            ' collapses to zero length. Example: a profile only 2.0 above the
                            ' origin gives 2.3333 + 0.0001.
                            wallHeight = baseBarrierHeight + 0.0001
                        End If
                    End If
                Else
                    ' A profile at or below the origin only raises a warning, and wallHeight keeps
                    ' the parameter value.
                    FDOTSAUtilities.RecordWarning(corridorState, RoadwayError.SubassemblyWarning, "Top of Wall profile is below insertion profile", corridorState.CurrentSubassemblyName)
                End If
            End If
        End If

        ' The default IncludeCap of 0 takes the first branch.
        If includeCap = 0 Then
            DrawWithCap(insertion, baseBarrierHeight, flip, includePileWall)
        Else
            DrawWithoutCap(insertion, baseBarrierHeight, flip)
        End If
    End Sub

    ''' <summary>
    ''' Draws a closed 13-point outline with a stepped cap on the back face and, optionally, a
    ''' rectangular wall hanging under the cap notch. Only an insertion value of 0 produces
    ''' geometry.
    ''' </summary>
    Private Sub DrawWithCap(insertion As Long, baseBarrierHeight As Double, flip As Integer, includePileWall As Long)
        'initialize variables, flip is now de facto
        Dim pt(12) As Point
        Dim ln(12) As Link
        'get initial point
        'depending on parameter value, code points
        If insertion = 0 Then 'Bottom of footing

            ' pt(0) is the local origin; every later point is placed relative to an earlier one,
            ' so changing one step shifts all the points after it.
            pt(0) = corridorPoints.Add(0.0, 0.0, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(1) = corridorPoints.Add(pt(0).Offset, pt(0).Elevation + 0.25, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(2) = corridorPoints.Add(pt(1).Offset + 5.0 / 12.0 * flip, pt(1).Elevation + 7.0 / 12.0, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ' pt(3) rises to 0.25 + 7/12 + 1.5 ≈ 2.3333 above pt(0), matching baseBarrierHeight.
            pt(3) = corridorPoints.Add(pt(2).Offset + 0.1875 * flip, pt(2).Elevation + FootingDepthDefault, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ' pt(4) therefore lands at elevation wallHeight relative to pt(0).
            pt(4) = corridorPoints.Add(pt(3).Offset, pt(3).Elevation + (wallHeight - baseBarrierHeight), FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ' With the defaults and flip = 1, the offset is 0.6042 + (0.6458 + 0.5 + 0.5) = 2.25.
            pt(5) = corridorPoints.Add(pt(4).Offset + (wallTopThickness + attachedWallThickness + capBackThickness) * flip, pt(4).Elevation, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(6) = corridorPoints.Add(pt(5).Offset, pt(5).Elevation - capBackHeight, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(7) = corridorPoints.Add(pt(6).Offset - (capBackThickness * flip), pt(6).Elevation, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ' The rise is capBackHeight - capTopThickness, so pt(8) sits capTopThickness below the
            ' top at pt(4) and pt(5); the defaults give 0.75 - 0.4167 = 0.3333.
            pt(8) = corridorPoints.Add(pt(7).Offset, pt(7).Elevation + (capBackHeight - capTopThickness), FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(9) = corridorPoints.Add(pt(8).Offset - (attachedWallThickness / 2 * flip), pt(8).Elevation, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ' After stepping back capBackThickness and then two half attachedWallThickness steps,
            ' pt(10) sits exactly wallTopThickness behind pt(4); the defaults give an offset of
            ' 1.25.
            pt(10) = corridorPoints.Add(pt(9).Offset - (attachedWallThickness / 2 * flip), pt(9).Elevation, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ' The elevation is measured from pt(0), not pt(10), so the footing bottom is
            ' FootingDepth below the origin whatever the wall height.
            pt(11) = corridorPoints.Add(pt(10).Offset, pt(0).Elevation - FootingDepth, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(12) = corridorPoints.Add(pt(0).Offset, pt(11).Elevation, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ' Links ln(0) through ln(4) trace the front face and the top, so only they get the top
            ' code as well as the barrier code.
            ln(0) = corridorLinks.Add(pt(0), pt(1), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(1) = corridorLinks.Add(pt(1), pt(2), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(2) = corridorLinks.Add(pt(2), pt(3), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(3) = corridorLinks.Add(pt(3), pt(4), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(4) = corridorLinks.Add(pt(4), pt(5), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(5) = corridorLinks.Add(pt(5), pt(6), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode, ","))
            ' The underside of the cap overhang and the footing bottom at ln(11) are the two links
            ' that also get the bottom code.
            ln(6) = corridorLinks.Add(pt(6), pt(7), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.bottomLinkCode, ","))
            ln(7) = corridorLinks.Add(pt(7), pt(8), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode, ","))
            ln(8) = corridorLinks.Add(pt(8), pt(9), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode, ","))
            ln(9) = corridorLinks.Add(pt(9), pt(10), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode, ","))
            ln(10) = corridorLinks.Add(pt(10), pt(11), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode, ","))
            ln(11) = corridorLinks.Add(pt(11), pt(12), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.bottomLinkCode, ","))
            ' ln(12) closes the loop back to pt(0), so the shape's link array forms one closed
            ' ring.
            ln(12) = corridorLinks.Add(pt(12), pt(0), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode, ","))
            ' The shape takes the whole ln array, so every slot from 0 to 12 must be filled before
            ' this call.
            corridorShapes.Add(ln, FDOTSAUtilities.FormatCodes(Me.barrierShapeCode, ","))
            'Draw attached Wall only if includeSheetWall = 0
            If includePileWall = 0 Then
                Dim p(3) As Point, l(3) As Link
                ' p(0) and p(1) repeat pt(8) and pt(10), so the wall's top edge matches the cap
                ' notch and the wall is attachedWallThickness wide.
                p(0) = corridorPoints.Add(pt(8).Offset, pt(8).Elevation, FDOTSAUtilities.FormatCodes(Me.attachedWallPointCode, ","))
                p(1) = corridorPoints.Add(pt(10).Offset, pt(10).Elevation, FDOTSAUtilities.FormatCodes(Me.attachedWallPointCode, ","))
                ' The bottom is measured from pt(1), not from the cap; with the defaults it is
                ' 0.25 - 8 = -7.75.
                p(2) = corridorPoints.Add(p(1).Offset, pt(1).Elevation - attachedWallPenetration, FDOTSAUtilities.FormatCodes(Me.attachedWallPointCode, ","))
                p(3) = corridorPoints.Add(p(0).Offset, p(2).Elevation, FDOTSAUtilities.FormatCodes(Me.attachedWallPointCode, ","))
                ' The attached wall's link and shape codes are passed as plain strings, not
                ' through FormatCodes.
                l(0) = corridorLinks.Add(p(0), p(1), Me.attachedWallLinkCode)
                l(1) = corridorLinks.Add(p(1), p(2), Me.attachedWallLinkCode)
                l(2) = corridorLinks.Add(p(2), p(3), Me.attachedWallLinkCode & "," & Me.bottomLinkCode)
                l(3) = corridorLinks.Add(p(3), p(0), Me.attachedWallLinkCode)
                corridorShapes.Add(l, Me.attachedWallShapeCode)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the same front face as DrawWithCap and then drops a plain back face to the footing
    ''' bottom, giving a closed 8-point outline. Only an insertion value of 0 produces geometry.
    ''' </summary>
    Private Sub DrawWithoutCap(insertion As Long, baseBarrierHeight As Double, flip As Integer)
        'initialize variables, flip is now de facto
        Dim pt(7) As Point
        Dim ln(7) As Link
        'get initial point
        'depending on parameter value, code points
        If insertion = 0 Then 'Bottom of footing

            pt(0) = corridorPoints.Add(0.0, 0.0, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(1) = corridorPoints.Add(pt(0).Offset, pt(0).Elevation + 0.25, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(2) = corridorPoints.Add(pt(1).Offset + 5.0 / 12.0 * flip, pt(1).Elevation + 7.0 / 12.0, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(3) = corridorPoints.Add(pt(2).Offset + 0.1875 * flip, pt(2).Elevation + FootingDepthDefault, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(4) = corridorPoints.Add(pt(3).Offset, pt(3).Elevation + (wallHeight - baseBarrierHeight), FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ' The back face lies wallTopThickness behind pt(4), which is the same offset pt(10)
            ' reaches in DrawWithCap; the defaults give 1.25.
            pt(5) = corridorPoints.Add(pt(4).Offset + wallTopThickness * flip, pt(4).Elevation, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ' As in DrawWithCap, the footing bottom is FootingDepth below pt(0), independent of
            ' wallHeight.
            pt(6) = corridorPoints.Add(pt(5).Offset, pt(0).Elevation - FootingDepth, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            pt(7) = corridorPoints.Add(pt(0).Offset, pt(6).Elevation, FDOTSAUtilities.FormatCodes(Me.pointCode, ","))
            ln(0) = corridorLinks.Add(pt(0), pt(1), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(1) = corridorLinks.Add(pt(1), pt(2), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(2) = corridorLinks.Add(pt(2), pt(3), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(3) = corridorLinks.Add(pt(3), pt(4), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(4) = corridorLinks.Add(pt(4), pt(5), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.topLinkCode, ","))
            ln(5) = corridorLinks.Add(pt(5), pt(6), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode, ","))
            ln(6) = corridorLinks.Add(pt(6), pt(7), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode & "," & Me.bottomLinkCode, ","))
            ' ln(7) closes the ring back to pt(0).
            ln(7) = corridorLinks.Add(pt(7), pt(0), FDOTSAUtilities.FormatCodes(Me.barrierLinkCode, ","))
            ' All eight links form one shape with the barrier shape code.
            corridorShapes.Add(ln, FDOTSAUtilities.FormatCodes(Me.barrierShapeCode, ","))
        End If
    End Sub
End Class

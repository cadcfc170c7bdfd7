' Draws a corridor cross-section made of a six-point closed wall shape and a four-point
' rectangular pad under it. GetInputParametersImplement and GetLogicalNamesImplement register
' parameter and target names, and DrawImplement reads them back by the same strings. DrawImplement
' reads every parameter with a fallback and rejects bad sizes. It then resolves optional top,
' bottom and surface targets into three elevations relative to the origin: y2 for the top, y3 for
' the face connection and y4 for the bottom. It checks their order before adding any points, links
' or shapes.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo
Imports ElsaNo.CodesSpecific

''' <summary>
''' Overrides the three SATemplate hooks. Each DrawImplement call builds the geometry fresh from the
''' corridor state, and none of the shown code changes the code-default fields.
''' </summary>
Public Class BrateLix
    Inherits SATemplate

    ''' <summary>
    ''' Side 1 sets mult to -1 in DrawImplement, which mirrors every horizontal offset. This default
    ''' and any value other than 1 leave mult at 1.
    ''' </summary>
    Private Const SideDefault As Int64 = 0
    ''' <summary>
    ''' InsertionPoint picks the layout: 0 centres the wall top on the origin, and 1 starts the wall
    ''' at the origin and extends it by wallTopWidth * mult. 2, or any value other than 0 and 1,
    ''' starts from the connection point and also uses its own elevation rules when the value is 2.
    ''' </summary>
    Private Const InsertionDefault As Int64 = 0
    ''' <summary>
    ''' Facing is read only by the InsertionPoint 0 layout. It decides which vertical side the
    ''' outline traces first, and so which side carries the y3 break point. With 0 that side is the
    ''' negative-offset one when mult is 1.
    ''' </summary>
    Private Const FacingDefault As Int64 = 0
    Private Const WallTopWidthDefault As Double = 0.8
    Private Const WallHeightDefault As Double = 10.0
    ''' <summary>
    ''' Subtracted from the top-of-wall elevation to get y2. Example: a top target 5.0 above the
    ''' origin with 0.75 cover gives y2 = 4.25.
    ''' </summary>
    Private Const WallCopingCoverDefault As Double = 0.75
    ''' <summary>
    ''' Vertical distance from the face connection y3 down to the bottom y4 whenever the bottom is
    ''' not set by a target.
    ''' </summary>
    Private Const GroundCoverDefault As Double = 2.0
    Private Const PadDepthDefault As Double = 0.66667
    Private Const PadWidthDefault As Double = 3.5

    ''' <summary>
    ''' Fallback codes that DrawImplement uses when reading the matching string parameter throws.
    ''' They hold the same library codes that GetInputParametersImplement registers.
    ''' </summary>
    Private WallPointCodeDefault As String = Codes.RWall.Code
    Private WallLinkCodeDefault As String = Codes.RWall.Code
    Private WallTopLinkCodeDefault As String = Codes.Top.Code
    Private WallShapeCodeDefault As String = Codes.RWall.Code
    Private PadPointCodeDefault As String = Codes.RWall.Code
    Private PadLinkCodeDefault As String = Codes.RWall.Code
    Private PadShapeCodeDefault As String = Codes.RWall.Code

    ''' <summary>
    ''' Registers every named long, double and string parameter with its default. DrawImplement
    ''' looks each name up again by exactly this string, so renaming one here without renaming it
    ''' there makes the draw fall back to the constant.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        Dim paramsLong As ParamLongCollection = corridorState.ParamsLong
        paramsLong.Add("Side", SideDefault)
        paramsLong.Add("InsertionPoint", InsertionDefault)
        paramsLong.Add("Facing", FacingDefault)
        Dim paramsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        paramsDouble.Add("WallTopWidth", WallTopWidthDefault)
        paramsDouble.Add("WallHeight", WallHeightDefault)
        paramsDouble.Add("WallCopingCover", WallCopingCoverDefault)
        paramsDouble.Add("GroundCover", GroundCoverDefault)
        ' PadDepth is registered with a literal value; PadDepthDefault is used only as a
        ' fallback in DrawImplement.
        paramsDouble.Add("PadDepth", 0.6667)
        paramsDouble.Add("PadWidth", PadWidthDefault)
        Dim paramsString As ParamStringCollection = corridorState.ParamsString
        ' Point, link and shape codes are plain strings that DrawImplement passes through
        ' FormatCodes with a comma separator. A user can therefore enter several comma-separated
        ' codes in one parameter.
        paramsString.Add("WallPointCode", Codes.RWall.Code)
        paramsString.Add("WallLinkCode", Codes.RWall.Code)
        paramsString.Add("WallTopLinkCode", Codes.Top.Code)
        paramsString.Add("WallShapeCode", Codes.RWall.Code)
        paramsString.Add("PadPointCode", Codes.RWall.Code)
        paramsString.Add("PadLinkCode", Codes.RWall.Code)
        paramsString.Add("PadShapeCode", Codes.RWall.Code)

    End Sub

    ''' <summary>
    ''' Adds the logical names that DrawImplement resolves later: two elevation targets and one
    ''' surface. The base class entries are registered first.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        With corridorState.ParamsLong
            ' These names must match the strings passed to ParamsElevTarget.Value and
            ' paramsSurface.Value in DrawImplement. Otherwise those lookups throw and the targets
            ' count as not found.
            Dim paramLong As Autodesk.Civil.Runtime.ParamLong = .Add("WallTopControlElevation", 5)
            paramLong.DisplayName = "Target Top Wall Elevation"
            Dim paramLong2 As Autodesk.Civil.Runtime.ParamLong = .Add("WallBottomControlElevation", 5)
            paramLong2.DisplayName = "Target Bottom Wall Elevation"
            Dim paramLong3 As Autodesk.Civil.Runtime.ParamLong = .Add("WallConnectionSurface", 1)
            paramLong3.DisplayName = "Wall Face Connection Surface"
        End With

    End Sub

    ''' <summary>
    ''' Builds the geometry for one station in these steps: read parameters, validate sizes, resolve
    ''' targets, compute y2, y3 and y4, check their order, then add wall points, links and shape,
    ''' followed by pad points, links and shape. Each failed check records a message and returns
    ''' before anything is added.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        Dim paramsLong As ParamLongCollection = corridorState.ParamsLong
        Dim paramsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramsString As ParamStringCollection = corridorState.ParamsString
        Dim paramsElevationTarget As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim paramsSurface As ParamSurfaceCollection = corridorState.ParamsSurface
        Dim points As PointCollection = corridorState.Points
        Dim links As LinkCollection = corridorState.Links
        Dim shapes As ShapeCollection = corridorState.Shapes

        Dim side As Long
        ' Every parameter read uses this pattern. If Value throws, for example because the name is
        ' missing, the matching default constant or field is used and drawing continues.
        Try
            side = paramsLong.Value("Side")
        Catch
            side = SideDefault
        End Try

        Dim location As Long
        Try
            location = paramsLong.Value("InsertionPoint")
        Catch
            location = InsertionDefault
        End Try

        Dim facing As Long
        Try
            facing = paramsLong.Value("Facing")
        Catch
            facing = FacingDefault
        End Try

        Dim wallTopWidth As Double
        Try
            wallTopWidth = paramsDouble.Value("WallTopWidth")
        Catch
            wallTopWidth = WallTopWidthDefault
        End Try

        Dim wallHeight As Double
        Try
            wallHeight = paramsDouble.Value("WallHeight")
        Catch
            wallHeight = WallHeightDefault
        End Try

        Dim wallCopingCover As Double
        Try
            wallCopingCover = paramsDouble.Value("WallCopingCover")
        Catch
            wallCopingCover = WallCopingCoverDefault
        End Try

        Dim groundCover As Double
        Try
            groundCover = paramsDouble.Value("GroundCover")
        Catch
            groundCover = GroundCoverDefault
        End Try

        Dim padDepth As Double
        Try
            padDepth = paramsDouble.Value("PadDepth")
        Catch
            padDepth = PadDepthDefault
        End Try

        Dim padWidth As Double
        Try
            padWidth = paramsDouble.Value("PadWidth")
        Catch
            padWidth = PadWidthDefault
        End Try


        Dim wallPointCode As String

        Try
            wallPointCode = paramsString.Value("WallPointCode")
        Catch ex As Exception
            wallPointCode = WallPointCodeDefault
        End Try

        Dim wallLinkCode As String

        Try
            wallLinkCode = paramsString.Value("WallLinkCode")
        Catch ex As Exception
            wallLinkCode = WallLinkCodeDefault
        End Try

        Dim wallTopLinkCode As String
        Try
            wallTopLinkCode = paramsString.Value("WallTopLinkCode")
        Catch ex As Exception
            wallTopLinkCode = WallTopLinkCodeDefault
        End Try

        Dim wallShapeCode As String
        Try
            wallShapeCode = paramsString.Value("WallShapeCode")
        Catch
            wallShapeCode = WallShapeCodeDefault
        End Try


        Dim padPointCode As String
        Try
            padPointCode = paramsString.Value("PadPointCode")
        Catch ex As Exception
            padPointCode = PadPointCodeDefault
        End Try

        Dim padLinkCode As String
        Try
            padLinkCode = paramsString.Value("PadLinkCode")
        Catch ex As Exception
            padLinkCode = PadLinkCodeDefault
        End Try

        Dim padShapeCode As String
        Try
            padShapeCode = paramsString.Value("PadShapeCode")
        Catch
            padShapeCode = PadShapeCodeDefault
        End Try

        ' mult turns every horizontal step into a signed step. With side 1, a step of
        ' +wallTopWidth / 2 = +0.4 becomes -0.4, which mirrors the whole section about the origin.
        Dim mult As Integer
        mult = 1
        If side = 1 Then
            mult = -1
        End If


        Dim padMult As Integer
        padMult = 1
        If facing = 0 Then
            padMult = -1
        End If

        ' The size checks record a warning and return before any point is added, so the
        ' subassembly draws nothing at this station.
        If wallHeight <= 0 Then
            FDOTSAUtilities.RecordWarning(corridorState, CorridorError.SubassemblyErrorG0 + 950, "Wall height must be larger than zero", corridorState.CurrentSubassemblyName)
            Return
        End If

        If wallTopWidth <= 0 Then
            FDOTSAUtilities.RecordWarning(corridorState, CorridorError.SubassemblyErrorG0 + 950, "Wall width must be larger than zero", corridorState.CurrentSubassemblyName)
            Return
        End If

        If padWidth <= 0 Then
            FDOTSAUtilities.RecordWarning(corridorState, CorridorError.SubassemblyErrorG0 + 950, "Pad width must be larger than zero", corridorState.CurrentSubassemblyName)
            Return
        End If

        ' This keeps the pad overhang (padWidth - wallTopWidth) / 2 non-negative. With defaults of
        ' 3.5 and 0.8 the pad extends 1.35 past each wall face, which centres it under the wall.
        If padWidth < wallTopWidth Then
            FDOTSAUtilities.RecordWarning(corridorState, CorridorError.SubassemblyErrorG0 + 955, "Pad width less than wall width", corridorState.CurrentSubassemblyName)
            Return
        End If

        'points
        Dim wallPoints(5) As Point
        Dim link(5) As Link
        Dim padPoints(3) As Point
        Dim padLink(3) As Link
        Dim oAlign As Alignment = Nothing
        Dim alignId As Autodesk.AutoCAD.DatabaseServices.ObjectId = Nothing
        Dim transMan As Autodesk.AutoCAD.DatabaseServices.TransactionManager = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase.TransactionManager

        Dim ParamsElevTarget As Autodesk.Civil.Runtime.ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim pimBaseLine As PointInMem = New PointInMem()
        Dim baseHeight As Double = pimBaseLine.Elevation
        ' Fallback target values used when a lookup fails. The top defaults to wallHeight and the
        ' bottom to -groundCover, and the surface defaults to 0, which is the origin elevation
        ' once values are made relative.
        Dim targetWallTopElev As Double = wallHeight
        Dim targetWallBottomElev As Double = -1 * groundCover
        Dim targetWallConnectSurfaceElev As Double = 0
        Dim wallTopElevationFound As Boolean = False
        Dim wallBottomElevationFound As Boolean = False
        Dim wallConnectSurfaceElevationFound As Boolean = False

        'dimesions in this sub code a based of a Top Origin at the 0,0 (centerline) point
        Dim pimWallOrigin As PointInMem = New PointInMem()
        ' When corridorState.Mode equals 1 the targets are not resolved, so all three flags stay
        ' False and the elevations come only from the parameters.
        If Not corridorState.Mode = 1 Then
            FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, alignId, pimWallOrigin)
            baseHeight = pimWallOrigin.Elevation

            Try
                ' Get the vertical elevation target using the Collection's Value method using the target's logical name
                Dim wallTopElevationTarget As SlopeElevationTarget = ParamsElevTarget.Value("WallTopControlElevation")
                ' Subtracting baseHeight turns the absolute target elevation into a height
                ' relative to the origin, because every point below is placed relative to it.
                ' Example: a target of 105.0 with an origin of 100.0 gives 5.0.
                targetWallTopElev = wallTopElevationTarget.GetElevation(alignId, corridorState.CurrentStation) - baseHeight
                wallTopElevationFound = True
            Catch ex As Exception

            End Try

            Try
                ' Get the vertical elevation target using the Collection's Value method using the target's logical name
                Dim wallBottomElevationTarget As SlopeElevationTarget = ParamsElevTarget.Value("WallBottomControlElevation")
                targetWallBottomElev = wallBottomElevationTarget.GetElevation(alignId, corridorState.CurrentStation) - baseHeight
                wallBottomElevationFound = True
            Catch ex As Exception

            End Try

            Try
                Dim wallConnectSurfaceTarget As Autodesk.AutoCAD.DatabaseServices.ObjectId = paramsSurface.Value("WallConnectionSurface")

                ' The connection surface is sampled at origin + wallTopWidth * mult for location 1,
                ' at the origin for location 2, and at origin + wallTopWidth / 2 * mult otherwise.
                If location = 1 Then
                    FDOTSAUtilities.CalcElevationOnSurface(wallConnectSurfaceTarget, alignId, corridorState.CurrentStation, pimWallOrigin.Offset + wallTopWidth * mult, targetWallConnectSurfaceElev)
                ElseIf location = 2 Then
                    FDOTSAUtilities.CalcElevationOnSurface(wallConnectSurfaceTarget, alignId, corridorState.CurrentStation, pimWallOrigin.Offset, targetWallConnectSurfaceElev)
                Else
                    FDOTSAUtilities.CalcElevationOnSurface(wallConnectSurfaceTarget, alignId, corridorState.CurrentStation, pimWallOrigin.Offset + wallTopWidth / 2 * mult, targetWallConnectSurfaceElev)
                End If
                ' Made relative to the origin in the same way as the two elevation targets, so y3
                ' can be compared directly with y2 and y4.
                targetWallConnectSurfaceElev = targetWallConnectSurfaceElev - baseHeight
                wallConnectSurfaceElevationFound = True
            Catch
            End Try
        End If
        '-------------------------------------------------------------------------------------
        Dim y0 As Double = wallHeight
        Dim y1 As Double = groundCover
        Dim y2 As Double = wallHeight
        Dim y3 As Double = 0
        Dim y4 As Double = -groundCover
        Dim y5 As Double = 0
        Dim y6 As Double = 0


        ' For layouts other than 2, each found target fixes its own elevation: top minus coping
        ' gives y2, the surface gives y3 and the bottom target gives y4. Any missing value is
        ' derived from its neighbour with wallHeight or groundCover.
        If Not location = 2 Then
            ' Top target only. Example: a relative top of 5.0 with 0.75 coping gives y2 4.25, y3
            ' 4.25 - 10 = -5.75 and y4 -5.75 - 2 = -7.75.
            If wallTopElevationFound And Not wallBottomElevationFound And Not wallConnectSurfaceElevationFound Then
                y2 = targetWallTopElev - wallCopingCover
                y3 = y2 - wallHeight
                y4 = y3 - groundCover
            ElseIf wallTopElevationFound And wallBottomElevationFound And Not wallConnectSurfaceElevationFound Then
                y2 = targetWallTopElev - wallCopingCover
                y4 = targetWallBottomElev
                y3 = y4 + groundCover
            ElseIf wallTopElevationFound And Not wallBottomElevationFound And wallConnectSurfaceElevationFound Then
                y2 = targetWallTopElev - wallCopingCover
                y3 = targetWallConnectSurfaceElev
                y4 = targetWallConnectSurfaceElev - groundCover
            ElseIf wallTopElevationFound And wallBottomElevationFound And wallConnectSurfaceElevationFound Then
                y2 = targetWallTopElev - wallCopingCover
                y3 = targetWallConnectSurfaceElev
                y4 = targetWallBottomElev
            ElseIf Not wallTopElevationFound And wallBottomElevationFound And wallConnectSurfaceElevationFound Then
                y2 = targetWallConnectSurfaceElev + wallHeight
                y4 = targetWallBottomElev
                y3 = targetWallConnectSurfaceElev
            ElseIf Not wallTopElevationFound And wallBottomElevationFound And Not wallConnectSurfaceElevationFound Then
                y4 = targetWallBottomElev
                y3 = y4 + groundCover
                y2 = y3 + wallHeight
            ElseIf Not wallTopElevationFound And Not wallBottomElevationFound And wallConnectSurfaceElevationFound Then
                y3 = targetWallConnectSurfaceElev
                y2 = y3 + wallHeight
                y4 = y3 - groundCover
            Else
                ' No target found (including Mode 1). The top sits at the origin elevation, so the
                ' defaults give y2 0, y3 -10 and y4 -12.
                y2 = 0
                y3 = wallHeight * -1
                y4 = y3 - groundCover
            End If
        Else
            ' For layout 2, y3 is always taken from the surface value, which stays 0 if the
            ' surface was not found. If no target is found at all, none of these branches runs,
            ' and y2 = wallHeight, y3 = 0 and y4 = -groundCover remain.
            If wallTopElevationFound And Not wallBottomElevationFound And Not wallConnectSurfaceElevationFound Then
                y2 = targetWallTopElev - wallCopingCover
                y3 = targetWallConnectSurfaceElev
                y4 = y3 - groundCover
            ElseIf wallTopElevationFound And wallBottomElevationFound And Not wallConnectSurfaceElevationFound Then
                y2 = targetWallTopElev - wallCopingCover
                y4 = targetWallBottomElev
                y3 = y4 + groundCover
            ElseIf wallTopElevationFound And Not wallBottomElevationFound And wallConnectSurfaceElevationFound Then
                y2 = targetWallTopElev - wallCopingCover
                y3 = targetWallConnectSurfaceElev
                y4 = targetWallConnectSurfaceElev - groundCover
            ElseIf wallTopElevationFound And wallBottomElevationFound And wallConnectSurfaceElevationFound Then
                y2 = targetWallTopElev - wallCopingCover
                y3 = targetWallConnectSurfaceElev
                y4 = targetWallBottomElev
            ElseIf Not wallTopElevationFound And wallBottomElevationFound And wallConnectSurfaceElevationFound Then
                y4 = targetWallBottomElev
                y3 = targetWallConnectSurfaceElev
                y2 = y3 + wallHeight

            ElseIf Not wallTopElevationFound And wallBottomElevationFound And Not wallConnectSurfaceElevationFound Then
                y4 = targetWallBottomElev
                y3 = targetWallConnectSurfaceElev
                y2 = y3 + wallHeight
            ElseIf Not wallTopElevationFound And Not wallBottomElevationFound And wallConnectSurfaceElevationFound Then
                y3 = targetWallConnectSurfaceElev
                y2 = y3 + wallHeight
                y4 = y3 - groundCover
            End If
            ' Unless a top-of-wall target already lowered it, y2 is lowered here by the coping cover.
            If Not wallTopElevationFound Then y2 = y2 - wallCopingCover
        End If

        ' Requires y2 >= y3 >= y4. Each check records an error and returns before any point is
        ' added. Example: a top target that puts y2 at -1.0 over a surface at y3 0.0 stops the
        ' draw here.
        If y2 < y3 Then
            FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyErrorG0 + 932, " :Top of Wall is below Face of Wall connection", corridorState.CurrentSubassemblyName)
            Return
        End If
        If y3 < y4 Then
            FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyErrorG0 + 932, " :Face of Wall connection is below Bottom of Wall", corridorState.CurrentSubassemblyName)
            Return
        End If
        If y2 < y4 Then
            FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyErrorG0 + 932, " :Top of Wall is below Bottom of Wall", corridorState.CurrentSubassemblyName)
            Return
        End If

        ' Layout 0 traced with the defaults, mult 1, facing 0 and no targets: wall points (0,0),
        ' (-0.4,0), (-0.4,-10), (-0.4,-12), (0.4,-12) and (0.4,0). The pad starts at -0.4 - 1.35 =
        ' -1.75, at elevation -12.
        If location = 0 Then
            If facing = 0 Then
                wallPoints(0) = points.Add(y5, y2, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(1) = points.Add(wallPoints(0).Offset - wallTopWidth / 2 * mult, wallPoints(0).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(2) = points.Add(wallPoints(1).Offset, y3, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(3) = points.Add(wallPoints(2).Offset, y4, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(4) = points.Add(wallPoints(3).Offset + wallTopWidth * mult, wallPoints(3).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(5) = points.Add(wallPoints(4).Offset, wallPoints(0).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                padPoints(0) = points.Add(wallPoints(3).Offset - (padWidth / 2 - wallTopWidth / 2) * mult, wallPoints(4).Elevation, FDOTSAUtilities.FormatCodes(padPointCode, ","))
            Else
                ' Facing 1 traces the same footprint the other way round: (0,0), (0.4,0),
                ' (0.4,-10), (0.4,-12), (-0.4,-12), (-0.4,0). Here the y3 break is on the +0.4
                ' face, and the pad again starts at -1.75.
                wallPoints(0) = points.Add(y5, y2, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(1) = points.Add(wallPoints(0).Offset + wallTopWidth / 2 * mult, wallPoints(0).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(2) = points.Add(wallPoints(1).Offset, y3, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(3) = points.Add(wallPoints(2).Offset, y4, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(4) = points.Add(wallPoints(3).Offset - wallTopWidth * mult, wallPoints(3).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                wallPoints(5) = points.Add(wallPoints(4).Offset, wallPoints(0).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
                padPoints(0) = points.Add(wallPoints(4).Offset - (padWidth / 2 - wallTopWidth / 2) * mult, wallPoints(4).Elevation, FDOTSAUtilities.FormatCodes(padPointCode, ","))
            End If
        ElseIf location = 1 Then
            ' Layout 1 with defaults and no targets: (0,0), (0.4,0), (0.8,0), (0.8,-10),
            ' (0.8,-12), (0,-12). The pad starts at 0 - 1.35 = -1.35 and ends at 2.15, so it is
            ' centred under the wall midpoint 0.4.
            wallPoints(0) = points.Add(y5, y2, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(1) = points.Add(wallPoints(0).Offset + wallTopWidth / 2 * mult, wallPoints(0).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(2) = points.Add(wallPoints(1).Offset + wallTopWidth / 2 * mult, wallPoints(1).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(3) = points.Add(wallPoints(2).Offset, y3, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(4) = points.Add(wallPoints(3).Offset, y4, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(5) = points.Add(wallPoints(4).Offset - wallTopWidth * mult, wallPoints(4).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            padPoints(0) = points.Add(wallPoints(5).Offset - (padWidth / 2 - wallTopWidth / 2) * mult, wallPoints(5).Elevation, FDOTSAUtilities.FormatCodes(padPointCode, ","))
        Else
            ' This layout starts at the connection point and goes down to y4. It steps
            ' +wallTopWidth * mult, because the minus sign and the -1 cancel, then goes up to y2
            ' and returns in two half-width steps to the starting offset. The pad is placed
            ' relative to wallPoints(0) at elevation y4.
            wallPoints(0) = points.Add(pimBaseLine.Offset, targetWallConnectSurfaceElev, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(1) = points.Add(wallPoints(0).Offset, y4, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(2) = points.Add(wallPoints(1).Offset - wallTopWidth * mult * -1, wallPoints(1).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(3) = points.Add(wallPoints(2).Offset, y2, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(4) = points.Add(wallPoints(3).Offset + wallTopWidth / 2 * mult * -1, wallPoints(3).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            wallPoints(5) = points.Add(wallPoints(4).Offset + wallTopWidth / 2 * mult * -1, wallPoints(4).Elevation, FDOTSAUtilities.FormatCodes(wallPointCode, ","))
            padPoints(0) = points.Add(wallPoints(0).Offset - (padWidth / 2 - wallTopWidth / 2) * mult, wallPoints(2).Elevation, FDOTSAUtilities.FormatCodes(padPointCode, ","))
        End If

        ' Links join wallPoints 0 to 5 in order and then 5 back to 0, giving the closed six-link
        ' loop that shapes.Add needs.
        link(0) = links.Add(wallPoints(0), wallPoints(1), FDOTSAUtilities.FormatCodes(wallLinkCode, ","))
        link(1) = links.Add(wallPoints(1), wallPoints(2), FDOTSAUtilities.FormatCodes(wallLinkCode, ","))
        If location = 1 Then
            ' In layout 1, the link from wallPoints(2) to wallPoints(3) also carries the top-link
            ' code. The two codes are joined with a comma so that FormatCodes receives both in one
            ' string.
            link(2) = links.Add(wallPoints(2), wallPoints(3), FDOTSAUtilities.FormatCodes(wallLinkCode & "," & wallTopLinkCode, ","))
        Else
            link(2) = links.Add(wallPoints(2), wallPoints(3), FDOTSAUtilities.FormatCodes(wallLinkCode, ","))
        End If
        link(3) = links.Add(wallPoints(3), wallPoints(4), FDOTSAUtilities.FormatCodes(wallLinkCode, ","))
        link(4) = links.Add(wallPoints(4), wallPoints(5), FDOTSAUtilities.FormatCodes(wallLinkCode, ","))
        If location = 1 Then
            link(5) = links.Add(wallPoints(5), wallPoints(0), FDOTSAUtilities.FormatCodes(wallLinkCode, ","))
        Else
            ' In every other layout, the closing link from wallPoints(5) to wallPoints(0) carries
            ' the extra top-link code.
            link(5) = links.Add(wallPoints(5), wallPoints(0), FDOTSAUtilities.FormatCodes(wallLinkCode & "," & wallTopLinkCode, ","))
        End If
        Dim shape As Autodesk.Civil.DatabaseServices.Shape = shapes.Add(link, FDOTSAUtilities.FormatCodes(wallShapeCode, ","))


        ' Pad rectangle: it runs across by padWidth * mult from padPoints(0) and then down by
        ' padDepth. With defaults in layout 0, the corners are (-1.75,-12), (1.75,-12),
        ' (1.75,-12.6667) and (-1.75,-12.6667).
        padPoints(1) = points.Add(padPoints(0).Offset + padWidth * mult, padPoints(0).Elevation, FDOTSAUtilities.FormatCodes(padPointCode, ","))
        padPoints(2) = points.Add(padPoints(1).Offset, padPoints(0).Elevation - padDepth, FDOTSAUtilities.FormatCodes(padPointCode, ","))
        padPoints(3) = points.Add(padPoints(0).Offset, padPoints(2).Elevation, FDOTSAUtilities.FormatCodes(padPointCode, ","))
        padLink(0) = links.Add(padPoints(0), padPoints(1), FDOTSAUtilities.FormatCodes(padLinkCode, ","))
        padLink(1) = links.Add(padPoints(1), padPoints(2), FDOTSAUtilities.FormatCodes(padLinkCode, ","))
        ' The bottom edge of the pad also gets the library Datum code, added to the pad link code.
        padLink(2) = links.Add(padPoints(2), padPoints(3), FDOTSAUtilities.FormatCodes(padLinkCode & "," & Codes.Datum.Code, ","))
        padLink(3) = links.Add(padPoints(3), padPoints(0), FDOTSAUtilities.FormatCodes(padLinkCode, ","))
        Dim padshape As Autodesk.Civil.DatabaseServices.Shape = shapes.Add(padLink, FDOTSAUtilities.FormatCodes(padShapeCode, ","))
    End Sub

End Class

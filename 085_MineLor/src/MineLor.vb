' Builds a retaining-wall cross-section (stem, footing and key) as one closed shape for a corridor
' subassembly. The Double and Long properties read and write named parameters in the active
' document's corridor state, and fall back to the constants when a name is missing.
' GetInputParametersImplement seeds every input with its default. GetOutputParametersImplement and
' GetLogicalNamesImplement declare the back-slope output and the top-of-wall target. DrawImplement
' reads the properties, takes the wall height from that target when it can, then emits fourteen
' points, fourteen links and one shape, and writes the back slope back at the end.
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports ElsaNo
''' <summary>
''' The overrides below are the template's hooks. Only DrawImplement produces geometry, and it
''' relies on the parameter names the other overrides register.
''' </summary>
Public Class MineLor
    Inherits SATemplate
#Region "Private Constants"
    ''' <summary>
    ''' These defaults seed the parameters in GetInputParametersImplement and serve as fallbacks
    ''' when a getter cannot find its parameter. As DrawImplement reads them, Side 0 builds to the
    ''' right, and InsertionPoint 1 puts the origin on the pavement side rather than at the face of
    ''' wall.
    ''' </summary>
    Private Const SideDefault As Long = 0
    Private Const InsertionPointDefault As Long = 1
    Private Const WallHeightDefault As Double = 8.0
    Private Const WallThicknessDefault As Double = 0.5
    ''' <summary>
    ''' The default back slope is 0.06 horizontal per unit of height. Over the default 8.0 height it
    ''' adds 0.48 to the stem's width at its base.
    ''' </summary>
    Private Const WallBackSlopeDefault As Double = 1.0 / 16.666666666666668
    Private Const BackFillClearanceDefault As Double = 0.33
    Private Const FootingCoverDefault As Double = 2.0
    Private Const FootingDepthDefault As Double = 0.67
    Private Const FootingWidthDefault As Double = 3.5
    Private Const KeyDepthDefault As Double = 0.5
    Private Const KeyWidthDefault As Double = 0.5
    Private Const ToeWidthDefault As Double = 0.5
#End Region
#Region "Private Members"
    Private Const MakeNonVertical As Double = 0.001

    ''' <summary>
    ''' These are cache fields. Each getter overwrites its field from the parameter collection on
    ''' every read, so a field only holds the last value read or written, and the collections hold
    ''' the values that count.
    ''' </summary>
    Private _side As Long
    Private _insertionPoint As Long
    Private _wallHeight As Double
    Private _wallThickness As Double
    Private _wallBackSlope As Double
    Private _backfillClearance As Double
    Private _footingCover As Double
    Private _footingDepth As Double
    Private _footingWidth As Double
    Private _keyDepth As Double
    Private _keyWidth As Double
    Private _toeWidth As Double
    ''' <summary>
    ''' Filled lazily by MyCorridorState from the active document, then reused for the life of the
    ''' instance.
    ''' </summary>
    Private _corridorState As CorridorState
    Private _paramsDouble As ParamDoubleCollection
    Private _paramsLong As ParamLongCollection
#End Region
#Region "Public Properties"
    ''' <summary>
    ''' Reads the Long parameter named Side; any exception from the lookup, such as a missing name,
    ''' yields SideDefault. The setter updates the existing item and falls back to Add when Item
    ''' throws. Every property below follows this pattern with its own name and default.
    ''' </summary>
    Public Property Side() As Long
        Get
            Try
                _side = ParamsLong.Value("Side")
            Catch
                _side = SideDefault
            End Try
            Return _side
        End Get
        Set(ByVal value As Long)
            Try
                ParamsLong.Item("Side").Value = value
            Catch
                ParamsLong.Add("Side", value)
            End Try
            _side = value
        End Set
    End Property
    Public Property InsertionPoint() As Long
        Get
            Try
                _insertionPoint = ParamsLong.Value("InsertionPoint")
            Catch
                _insertionPoint = InsertionPointDefault
            End Try
            Return _insertionPoint
        End Get
        Set(ByVal value As Long)
            Try
                ParamsLong.Item("InsertionPoint").Value = value
            Catch
                ParamsLong.Add("InsertionPoint", value)
            End Try
            _insertionPoint = value
        End Set
    End Property
    Public Property WallHeight() As Double
        Get
            Try
                _wallHeight = ParamsDouble.Value("WallHeight")
            Catch
                _wallHeight = WallHeightDefault
            End Try
            Return _wallHeight
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("WallHeight").Value = value
            Catch
                ParamsDouble.Add("WallHeight", value)
            End Try
            _wallHeight = value
        End Set
    End Property
    Public Property WallThickness() As Double
        Get
            Try
                _wallThickness = ParamsDouble.Value("WallThickness")
            Catch
                _wallThickness = WallThicknessDefault
            End Try
            Return _wallThickness
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("WallThickness").Value = value
            Catch
                ParamsDouble.Add("WallThickness", value)
            End Try
            _wallThickness = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other getters, this one goes through Item(...).Value. A missing name still lands
    ''' in the Catch and returns the default.
    ''' </summary>
    Public Property WallBackSlope() As Double
        Get
            Try
                _wallBackSlope = ParamsDouble.Item("WallBackSlope").Value
            Catch
                _wallBackSlope = WallBackSlopeDefault
            End Try
            Return _wallBackSlope
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("WallBackSlope").Value = value
            Catch
                ParamsDouble.Add("WallBackSlope", value)
            End Try
            _wallBackSlope = value
        End Set
    End Property
    Public Property BackFillClearance() As Double
        Get
            Try
                _backfillClearance = ParamsDouble.Value("BackFillClearance")
            Catch
                _backfillClearance = BackFillClearanceDefault
            End Try
            Return _backfillClearance
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("BackFillClearance").Value = value
            Catch
                ParamsDouble.Add("BackFillClearance", value)
            End Try
            _backfillClearance = value
        End Set
    End Property
    Public Property FootingCover() As Double
        Get
            Try
                _footingCover = ParamsDouble.Value("FootingCover")
            Catch
                _footingCover = FootingCoverDefault
            End Try
            Return _footingCover
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("FootingCover").Value = value
            Catch
                ParamsDouble.Add("FootingCover", value)
            End Try
            _footingCover = value
        End Set
    End Property
    Public Property FootingDepth() As Double
        Get
            Try
                _footingDepth = ParamsDouble.Value("FootingDepth")
            Catch
                _footingDepth = FootingDepthDefault
            End Try
            Return _footingDepth
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("FootingDepth").Value = value
            Catch
                ParamsDouble.Add("FootingDepth", value)
            End Try
            _footingDepth = value
        End Set
    End Property
    Public Property FootingWidth() As Double
        Get
            Try
                _footingWidth = ParamsDouble.Value("FootingWidth")
            Catch
                _footingWidth = FootingWidthDefault
            End Try
            Return _footingWidth
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("FootingWidth").Value = value
            Catch
                ParamsDouble.Add("FootingWidth", value)
            End Try
            _footingWidth = value
        End Set
    End Property
    Public Property KeyDepth() As Double
        Get
            Try
                _keyDepth = ParamsDouble.Value("KeyDepth")
            Catch
                _keyDepth = KeyDepthDefault
            End Try
            Return _keyDepth
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("KeyDepth").Value = value
            Catch
                ParamsDouble.Add("KeyDepth", value)
            End Try
            _keyDepth = value
        End Set
    End Property
    Public Property KeyWidth() As Double
        Get
            Try
                _keyWidth = ParamsDouble.Value("KeyWidth")
            Catch
                _keyWidth = KeyWidthDefault
            End Try
            Return _keyWidth
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("KeyWidth").Value = value
            Catch
                ParamsDouble.Add("KeyWidth", value)
            End Try
            _keyWidth = value
        End Set
    End Property
    Public Property ToeWidth() As Double
        Get
            Try
                _toeWidth = ParamsDouble.Value("ToeWidth")
            Catch
                _toeWidth = ToeWidthDefault
            End Try
            Return _toeWidth
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("ToeWidth").Value = value
            Catch
                ParamsDouble.Add("ToeWidth", value)
            End Try
            _toeWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Caches the active document's corridor state on first use. All properties work against that
    ''' state, not the corridorState argument the overrides receive.
    ''' </summary>
    Public ReadOnly Property MyCorridorState() As CorridorState
        Get
            If _corridorState Is Nothing Then
                _corridorState = CivilApplication.ActiveDocument.CorridorState
            End If
            Return _corridorState
        End Get
    End Property
    ''' <summary>
    ''' Always re-fetched from MyCorridorState, so a collection assigned through the setter is
    ''' replaced on the next read.
    ''' </summary>
    Public Property ParamsDouble() As ParamDoubleCollection
        Get
            _paramsDouble = MyCorridorState.ParamsDouble
            Return _paramsDouble
        End Get
        Set(ByVal value As ParamDoubleCollection)
            _paramsDouble = value
        End Set
    End Property
    Public Property ParamsLong() As ParamLongCollection
        Get
            _paramsLong = MyCorridorState.ParamsLong
            Return _paramsLong
        End Get
        Set(ByVal value As ParamLongCollection)
            _paramsLong = value
        End Set
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Seeds each input parameter with its default through the property setters, which add the name
    ''' when it is not yet present.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        Dim doubleParams As ParamDoubleCollection = corridorState.ParamsDouble
        Dim longParams As ParamLongCollection = corridorState.ParamsLong
        Side = SideDefault
        InsertionPoint = InsertionPointDefault
        WallThickness = WallThicknessDefault
        WallHeight = WallHeightDefault
        WallBackSlope = WallBackSlopeDefault
        BackFillClearance = BackFillClearanceDefault
        FootingCover = FootingCoverDefault
        FootingWidth = FootingWidthDefault
        FootingDepth = FootingDepthDefault
        ToeWidth = ToeWidthDefault
        KeyDepth = KeyDepthDefault
        KeyWidth = KeyWidthDefault
    End Sub
    ''' <summary>
    ''' Registers WallBackSlope as an InOut parameter. DrawImplement writes the value it used to the
    ''' same name at the end of each draw.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        Dim doubleParams As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramBackOffsetSlope As ParamDouble = doubleParams.Add("WallBackSlope", WallBackSlopeDefault)
        paramBackOffsetSlope.DisplayName = "Wall Back Slope"
        If Not paramBackOffsetSlope Is Nothing Then
            paramBackOffsetSlope.Access = ParamAccessType.InOut ' Required for advanced tables
        End If
    End Sub
    ''' <summary>
    ''' Declares the Long parameter for the top-of-wall target. Its name must match the
    ''' WallTopElevation lookup in ParamsElevationTarget inside DrawImplement.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        Dim longParams As ParamLongCollection = corridorState.ParamsLong
        Dim paramTopOfWall As ParamLong = longParams.Add("WallTopElevation", 5)
        paramTopOfWall.DisplayName = "Top of Wall Profile"
    End Sub
    ''' <summary>
    ''' Works in four stages: copy every input into locals, resolve the working wall height, compute
    ''' the points and links for the chosen insertion point, then bundle all links into one shape.
    ''' Every offset is multiplied by width, so the whole section mirrors about the origin when Side
    ''' is 1.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        Dim longParams As ParamLongCollection = corridorState.ParamsLong
        Dim doubleParams As ParamDoubleCollection = corridorState.ParamsDouble
        'Inputs and temporary properties
        Dim lSide As Long = Side  ' 0 = right, 1 = left
        Dim lInsertionPoint As Long = InsertionPoint '0=Face of Wall, 1=Pavement
        Dim dWallThickness As Double = WallThickness
        Dim dWallHeight As Double = WallHeight ' Using the variable "Top of Wall Profile", this will be overridden in code.
        Dim dWallBackSlope As Double = WallBackSlope
        Dim dBackFillClearance As Double = BackFillClearance
        Dim dFootingCover As Double = FootingCover
        Dim dFootingWidth As Double = FootingWidth
        Dim dFootingDepth As Double = FootingDepth
        Dim dToeWidth As Double = ToeWidth
        Dim dKeyDepth As Double = KeyDepth
        Dim dKeyWidth As Double = KeyWidth
        ' Horizontal distance from the face to the far edge of the stem at footing level. Each
        ' geometry branch sets it as thickness plus height times back slope.
        Dim topOfWallToHeelLength As Double = 0.0
        ' Offset sign: +1 builds to the right, and -1 (Side = 1) builds to the left.
        Dim width As Double = 1.0
        Dim dMakeNonVertical As Double = MakeNonVertical

        'Output regions
        Dim outputPoints As PointCollection = corridorState.Points
        'Points
        Dim pFaceOfWallBottom As Point = Nothing
        Dim pFaceOfWallTop As Point = Nothing
        Dim pBackofKey As Point = Nothing
        Dim pBackOfKeyfromFront As Point = Nothing
        Dim pToeBottom As Point = Nothing
        Dim pToeTop As Point = Nothing
        Dim pKeyBottom As Point = Nothing
        Dim pBottomOffsetPoint As Point = Nothing
        Dim pKeyBottomInnerPointShape As Point = Nothing
        Dim pToeInnerPointShape As Point = Nothing
        Dim pKeyBottomOuterPointShape As Point = Nothing
        Dim pBottomOffsetPointShape As Point = Nothing
        Dim pToeBottomPointShape As Point = Nothing
        Dim pToeTopPointShape As Point = Nothing

        Dim outputLinks As LinkCollection = corridorState.Links
        ' Links are also collected here in drawing order, so they can be passed to the shape at
        ' the end as one closed boundary.
        Dim outputLinksList As New List(Of Link)

        Dim alignmentId As ObjectId = New ObjectId
        Dim outputShapes As ShapeCollection
        Dim tm As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager

        Dim elevationTargetParams As ParamElevationTargetCollection
        elevationTargetParams = corridorState.ParamsElevationTarget
        Dim pAlignmentOrigin As New PointInMem

        If lSide = 1 Then width = -1.0
        ' Outside layout mode, the height comes from the top-of-wall target when possible. In
        ' layout mode, or when the alignment or origin lookup throws, the stored WallHeight less
        ' FootingCover is used, and the sizing step adds the cover back.
        If Not corridorState.Mode = CorridorMode.Layout Then
            Try
                ' Fills alignmentId and the origin point. The origin's elevation is the reference
                ' that both height branches subtract from.
                Call FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, alignmentId, pAlignmentOrigin)
                'Parameter wallTopElevation calculations
                Dim IsGood As Boolean = False
                Dim slopeEvElevTarget As SlopeElevationTarget
                Dim wallTopElevation As Double = 0
                ' A missing or unassigned WallTopElevation target throws here. The empty Catch
                ' leaves IsGood False, so the stored height is used.
                Try
                    slopeEvElevTarget = elevationTargetParams.Value("WallTopElevation")
                    wallTopElevation = slopeEvElevTarget.GetElevation(alignmentId, corridorState.CurrentStation)
                    IsGood = True
                Catch ex As Exception
                End Try
                If IsGood = True Then
                    ' With the face of wall at the origin, the target must lie above it. E.g.
                    ' origin 100.0 and target 106.0 give dWallHeight 6.0, which becomes 8.0 once
                    ' FootingCover 2.0 is added below. The wall top then lands at 8.0 − 2.0 = 6.0
                    ' above the origin, exactly on the target.
                    If lInsertionPoint = 0 Then 'face of wall
                        If wallTopElevation > pAlignmentOrigin.Elevation Then
                            dWallHeight = wallTopElevation - pAlignmentOrigin.Elevation
                        Else
                            ' An inverted height ends the draw before any point is added, so this
                            ' station gets only the warning.
                            Call FDOTSAUtilities.RecordWarning(corridorState, CorridorError.DesignError, " Top of wall is lower than face of wall connector ", corridorState.CurrentSubassemblyName)
                            Return
                        End If
                    Else 'Element(1) = pavement
                        ' With the pavement-side origin, the target must lie below it. E.g. origin
                        ' 105.0 and target 100.0 give 5.0, and the front-face point later lands at
                        ' −5.0, on the target.
                        If pAlignmentOrigin.Elevation > wallTopElevation Then
                            dWallHeight = pAlignmentOrigin.Elevation - wallTopElevation
                        Else
                            Call FDOTSAUtilities.RecordWarning(corridorState, CorridorError.DesignError, " Top of wall is lower than face of wall connector ", corridorState.CurrentSubassemblyName)
                            Return
                        End If
                    End If
                Else
                    'Wall height is a local variable for computations
                    dWallHeight = WallHeight - dFootingCover 'In the parameter list this is the difference between the top of wall and the face of connector
                End If
            Catch
                'Wall height is a local variable for computations
                dWallHeight = WallHeight - dFootingCover 'In the parameter list this is the difference between the top of wall and the face of connector
            End Try
        Else
            'Wall height is a local variable for computations
            dWallHeight = WallHeight - dFootingCover 'In the parameter list this is the difference between the top of wall and the face of connector
        End If
        'Sizing computations

        If lInsertionPoint = 0 Then
            ' Adding FootingCover back turns the height above the origin into the height down to
            ' the footing top. With layout defaults, (8.0 − 2.0) + 2.0 = 8.0, and 0.5 + 8.0 × 0.06
            ' gives topOfWallToHeelLength 0.98.
            dWallHeight = dWallHeight + dFootingCover
            topOfWallToHeelLength = dWallThickness + dWallHeight * dWallBackSlope
            'Points - Face of Wall
            pFaceOfWallBottom = outputPoints.Add(0 * width, 0, CodesSpecific.Codes.RWFront.Code)
            ' With the origin at the face of wall, the stem rises from 0 to dWallHeight −
            ' dFootingCover (6.0 with defaults), and the footing top sits at −dFootingCover
            ' (−2.0).
            pFaceOfWallTop = outputPoints.Add(pFaceOfWallBottom.Offset, dWallHeight - dFootingCover, CodesSpecific.Codes.RWTop.Code)
            pBackofKey = outputPoints.Add(dWallThickness * width, pFaceOfWallTop.Elevation, CodesSpecific.Codes.RWBack.Code)
            ' This point drops BackFillClearance (0.33) below the top and steps out 0.33 × 0.06 =
            ' 0.0198, following the battered back.
            pBackOfKeyfromFront = outputPoints.Add((dWallThickness + (dBackFillClearance * dWallBackSlope)) * width, pBackofKey.Elevation - dBackFillClearance, CodesSpecific.Codes.RWHinge.Code)
            'Points - Footing
            pToeBottom = outputPoints.Add((topOfWallToHeelLength) * width, -dFootingCover, "")
            pToeTop = outputPoints.Add((dFootingWidth - dToeWidth) * width, pToeBottom.Elevation, "")
            pKeyBottom = outputPoints.Add(pToeTop.Offset, pToeTop.Elevation - dFootingDepth, "")
            pBottomOffsetPoint = outputPoints.Add((dKeyWidth) * width, pKeyBottom.Elevation, "")
            pKeyBottomInnerPointShape = outputPoints.Add((dKeyWidth) * width, pBottomOffsetPoint.Elevation - dKeyDepth, "")
            pToeInnerPointShape = outputPoints.Add(0 * width, pKeyBottomInnerPointShape.Elevation, "")
            pKeyBottomOuterPointShape = outputPoints.Add(0 * width, pBottomOffsetPoint.Elevation, "")
            pBottomOffsetPointShape = outputPoints.Add(-dToeWidth * width, pKeyBottomOuterPointShape.Elevation, "")
            pToeBottomPointShape = outputPoints.Add(pBottomOffsetPointShape.Offset, pToeBottom.Elevation, "")
            pToeTopPointShape = outputPoints.Add(0 * width, pToeBottomPointShape.Elevation, "")
            'Links
            outputLinksList.Add(outputLinks.Add(pFaceOfWallBottom, pFaceOfWallTop, FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Top.Code & "," & CodesSpecific.Codes.RWTop.Code, ",")))
            outputLinksList.Add(outputLinks.Add(pFaceOfWallTop, pBackofKey, FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Top.Code & "," & CodesSpecific.Codes.RWTop.Code, ",")))
            outputLinksList.Add(outputLinks.Add(pBackofKey, pBackOfKeyfromFront, FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Top.Code & "," & CodesSpecific.Codes.RWTop.Code, ",")))
            ' In this branch the remaining links get no code, whereas the pavement branch codes
            ' them Wall.
            outputLinksList.Add(outputLinks.Add(pBackOfKeyfromFront, pToeBottom, ""))
            outputLinksList.Add(outputLinks.Add(pToeBottom, pToeTop, ""))
            outputLinksList.Add(outputLinks.Add(pToeTop, pKeyBottom, ""))
            outputLinksList.Add(outputLinks.Add(pKeyBottom, pBottomOffsetPoint, CodesSpecific.Codes.Datum.Code))
            outputLinksList.Add(outputLinks.Add(pBottomOffsetPoint, pKeyBottomInnerPointShape, ""))
            outputLinksList.Add(outputLinks.Add(pKeyBottomInnerPointShape, pToeInnerPointShape, CodesSpecific.Codes.Datum.Code))
            outputLinksList.Add(outputLinks.Add(pToeInnerPointShape, pKeyBottomOuterPointShape, ""))
            outputLinksList.Add(outputLinks.Add(pKeyBottomOuterPointShape, pBottomOffsetPointShape, CodesSpecific.Codes.Datum.Code))
            outputLinksList.Add(outputLinks.Add(pBottomOffsetPointShape, pToeBottomPointShape, ""))
            outputLinksList.Add(outputLinks.Add(pToeBottomPointShape, pToeTopPointShape, ""))
            outputLinksList.Add(outputLinks.Add(pToeTopPointShape, pFaceOfWallBottom, ""))
        Else
            ' With the pavement-side origin, the wall hangs below the origin. With layout
            ' defaults, dWallHeight again becomes 8.0, and the top of the section sits
            ' BackFillClearance (0.33) above the origin.
            dWallHeight = dWallHeight + dFootingCover
            topOfWallToHeelLength = dWallThickness + dWallHeight * dWallBackSlope
            'Points - Face of Wall
            pFaceOfWallBottom = outputPoints.Add(0 * width, 0, CodesSpecific.Codes.RWHinge.Code)
            ' The back top sits 0.0198 out and 0.33 up. The stem top runs 0.5 further, to 0.5198,
            ' and the front face drops vertically from there.
            pFaceOfWallTop = outputPoints.Add(dBackFillClearance * dWallBackSlope * width, dBackFillClearance, CodesSpecific.Codes.RWBack.Code)
            pBackofKey = outputPoints.Add((dBackFillClearance * dWallBackSlope + dWallThickness) * width, pFaceOfWallTop.Elevation, CodesSpecific.Codes.RWTop.Code)
            ' −(dWallHeight − dFootingCover) is where the target elevation resolves (−6.0 with
            ' defaults). Below it, the face continues through the cover to the footing top at
            ' −dWallHeight (−8.0).
            pBackOfKeyfromFront = outputPoints.Add(pBackofKey.Offset, -(dWallHeight - dFootingCover), CodesSpecific.Codes.RWFront.Code)
            pToeBottom = outputPoints.Add(pBackofKey.Offset, -dWallHeight, "")
            'Points - Footing
            pToeTop = outputPoints.Add((dBackFillClearance * dWallBackSlope + dWallThickness + dToeWidth) * width, pToeBottom.Elevation, "")
            pKeyBottom = outputPoints.Add(pToeTop.Offset, pToeBottom.Elevation - dFootingDepth, "")
            pBottomOffsetPoint = outputPoints.Add(pToeBottom.Offset, pKeyBottom.Elevation, "")
            pKeyBottomInnerPointShape = outputPoints.Add(pToeBottom.Offset, pBottomOffsetPoint.Elevation - dKeyDepth, "")
            pToeInnerPointShape = outputPoints.Add((dBackFillClearance * dWallBackSlope + dWallThickness - dKeyWidth) * width, pKeyBottomInnerPointShape.Elevation, "")
            pKeyBottomOuterPointShape = outputPoints.Add(pToeInnerPointShape.Offset, pBottomOffsetPoint.Elevation, "")
            ' Heel-end offset: the batter over the height below the clearance, (8.0 − 0.33) × 0.06
            ' = 0.4602, plus the heel beyond the stem base, 3.5 − (0.98 + 0.5) = 2.02, giving
            ' −2.4802. The footing then spans −2.4802 to 1.0198, again FootingWidth 3.5.
            pBottomOffsetPointShape = outputPoints.Add(-((dWallHeight - dBackFillClearance) * dWallBackSlope + (dFootingWidth - (topOfWallToHeelLength + dToeWidth))) * width, pKeyBottomOuterPointShape.Elevation, "")
            pToeBottomPointShape = outputPoints.Add(pBottomOffsetPointShape.Offset, pToeBottom.Elevation, "")
            ' This is where the battered back meets the footing top, at −0.4602 with defaults. The
            ' closing link returns from here to the origin along the back face.
            pToeTopPointShape = outputPoints.Add(-((dWallHeight - dBackFillClearance) * dWallBackSlope) * width, pToeBottom.Elevation, "")
            'Links
            outputLinksList.Add(outputLinks.Add(pFaceOfWallBottom, pFaceOfWallTop, FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Top.Code & "," & CodesSpecific.Codes.RWTop.Code, ",")))
            outputLinksList.Add(outputLinks.Add(pFaceOfWallTop, pBackofKey, FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Top.Code & "," & CodesSpecific.Codes.RWTop.Code, ",")))
            outputLinksList.Add(outputLinks.Add(pBackofKey, pBackOfKeyfromFront, FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Top.Code & "," & CodesSpecific.Codes.RWTop.Code, ",")))
            outputLinksList.Add(outputLinks.Add(pBackOfKeyfromFront, pToeBottom, CodesSpecific.Codes.Wall.Code))
            outputLinksList.Add(outputLinks.Add(pToeBottom, pToeTop, CodesSpecific.Codes.Wall.Code))
            outputLinksList.Add(outputLinks.Add(pToeTop, pKeyBottom, CodesSpecific.Codes.Wall.Code))
            outputLinksList.Add(outputLinks.Add(pKeyBottom, pBottomOffsetPoint, CodesSpecific.Codes.Datum.Code))
            outputLinksList.Add(outputLinks.Add(pBottomOffsetPoint, pKeyBottomInnerPointShape, CodesSpecific.Codes.Wall.Code))
            outputLinksList.Add(outputLinks.Add(pKeyBottomInnerPointShape, pToeInnerPointShape, CodesSpecific.Codes.Datum.Code))
            outputLinksList.Add(outputLinks.Add(pToeInnerPointShape, pKeyBottomOuterPointShape, CodesSpecific.Codes.Wall.Code))
            outputLinksList.Add(outputLinks.Add(pKeyBottomOuterPointShape, pBottomOffsetPointShape, CodesSpecific.Codes.Datum.Code))
            outputLinksList.Add(outputLinks.Add(pBottomOffsetPointShape, pToeBottomPointShape, CodesSpecific.Codes.Wall.Code))
            outputLinksList.Add(outputLinks.Add(pToeBottomPointShape, pToeTopPointShape, CodesSpecific.Codes.Wall.Code))
            outputLinksList.Add(outputLinks.Add(pToeTopPointShape, pFaceOfWallBottom, CodesSpecific.Codes.Wall.Code))
        End If

        ' All fourteen links become one shape coded RWall. The back slope used in this draw is
        ' then added under WallBackSlope, the InOut parameter registered in
        ' GetOutputParametersImplement.
        outputShapes = corridorState.Shapes

        'Apply feature line codes
        outputShapes.Add(outputLinksList.ToArray, CodesSpecific.Codes.RWall.Code)

        ' Modify any applicable local parameters
        ' ** Assign local parameters to corridorState parameters
        doubleParams.Add("WallBackSlope", dWallBackSlope)
    End Sub
#End Region
End Class

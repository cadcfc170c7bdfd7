' Draws a curb-and-gutter cross section as a Civil 3D corridor subassembly built on SATemplate.
' The three Get...Implement overrides register the parameter names, defaults and logical target
' that DrawImplement later reads back from the corridor state, so a name changed in one place must
' be changed in the other. DrawImplement reads every parameter with a fallback to the class
' defaults. Outside Layout mode it may promote a standard curb type to its drop-curb row when the
' trigger target test passes. It then loads that type's dimensions into a CurbDimensions value and
' chains points from the insertion point into a closed curb shape, plus an optional base shape
' beneath it.
Imports System
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports System.Math
Imports ACAE = Autodesk.Civil.ApplicationServices
Imports ACDB = Autodesk.Civil.DatabaseServices
Imports ACR = Autodesk.Civil.Runtime
Imports AcDbMgd = Autodesk.AutoCAD.Runtime
Imports ACADDB = Autodesk.AutoCAD.DatabaseServices
Imports ACADAPP = Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class CurbGutterFixed
    Inherits SATemplate
    'Default Values----------------------------------------------------
    Private Const SideDefault As Integer = 0

    Private Const InsertionPointDefault As Integer = 0          '0-Edge Traveled Way, 1-Right of Way, 2-Edge Tranparent Roadway
    Private Const CurbTypeDefault As Integer = 0                '0-0.5 Depth, 1-0.66 Depth, 2-0.5 Depth Rnd Top, 3-0.5 Depth Drop Curb, 4-0.66 Depth Drop Curb, 5-0.5 Depth Drop Curb Rnd. Top, 6-Type F, 7-Type E
    Private Const FlatBottomDefault As Integer = 0              '0-No, 1-Yes
    Private Const SlopeDefault As Double = -0.02
    Private Const BaseDepthDefault As Double = 0.667
    Private Const BaseExtensionDefault As Double = 0.333

    ''' <summary>
    ''' DrawImplement uses these fallback codes only when reading the matching string parameter
    ''' throws. GetInputParametersImplement registers its defaults from the same code sources, so
    ''' the two places should stay in step. The inside and outside bottom points share one code.
    ''' </summary>
    Private CodePointLipDefault As String = ElsaNo.CodesSpecific.Codes.Flange.Code
    Private CodePointFlowLineDefault As String = ElsaNo.CodesSpecific.Codes.Flowline_Gutter.Code
    Private CodePointFaceDefault As String = ElsaNo.CodesSpecific.Codes.Face_Curb.Code
    Private CodePointBackDefault As String = ElsaNo.CodesSpecific.Codes.BackCurb.Code
    Private CodePointBottomInsideDefault As String = ElsaNo.CodesSpecific.Codes.BottomCurb.Code
    Private CodePointBottomOutsideDefault As String = ElsaNo.CodesSpecific.Codes.BottomCurb.Code
    Private CodePointBottomInsideBaseDefault As String = ElsaNo.CodesSpecific.Codes.Base_Inside.Code
    Private CodePointBottomOutsideBaseDefault As String = ElsaNo.CodesSpecific.Codes.Base_Outside.Code
    Private CodeLinkTopDefault As String = ElsaNo.CodesSpecific.Codes.TopCurb.Code
    Private CodeLinkDatumDefault As String = ElsaNo.CodesSpecific.Codes.Datum.Code
    Private CodeShapeCurbDefault As String = ElsaNo.CodesSpecific.Codes.Curb.Code
    Private CodeShapeBaseDefault As String = ElsaNo.CodesSpecific.Codes.Base.Code
    'END Default Values------------------------------------------------


    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As ACR.CorridorState)
        ' Each Get override runs the base registration first, then adds this subassembly's entries
        ' to the same collections.
        MyBase.GetLogicalNamesImplement(corridorState)
        Dim cLongs As ParamLongCollection = corridorState.ParamsLong
        Dim pDropCurbTrigger As ParamLong
        ' Registers DropCurbTrigger as a logical name so a target can be mapped to it.
        ' DrawImplement later reads the mapped target from ParamsOffsetTarget under the same name.
        pDropCurbTrigger = cLongs.Add("DropCurbTrigger", 4)
        pDropCurbTrigger.DisplayName = "Drop Curb Trigger Line"
    End Sub

    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As ACR.CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        Dim cLongs As ParamLongCollection = corridorState.ParamsLong
        Dim cDoubles As ParamDoubleCollection = corridorState.ParamsDouble
        Dim cStrings As ParamStringCollection = corridorState.ParamsString

        ' These names are the keys DrawImplement looks up. The long values are codes whose
        ' meanings are listed beside the constants above.
        cLongs.Add("InsertionPoint", InsertionPointDefault)
        cLongs.Add("CurbType", CurbTypeDefault)
        cLongs.Add("FlatBottom", FlatBottomDefault)

        cDoubles.Add("Slope", SlopeDefault)
        cDoubles.Add("BaseDepth", BaseDepthDefault)
        cDoubles.Add("BaseExtension", BaseExtensionDefault)

        cStrings.Add("CodePointLip", ElsaNo.CodesSpecific.Codes.Flange.Code)
        cStrings.Add("CodePointFlowLine", ElsaNo.CodesSpecific.Codes.Flowline_Gutter.Code)
        cStrings.Add("CodePointFace", ElsaNo.CodesSpecific.Codes.Face_Curb.Code)
        cStrings.Add("CodePointBack", ElsaNo.CodesSpecific.Codes.BackCurb.Code)
        cStrings.Add("CodePointBottomInside", ElsaNo.CodesSpecific.Codes.BottomCurb.Code)
        cStrings.Add("CodePointBottomOutside", ElsaNo.CodesSpecific.Codes.BottomCurb.Code)
        cStrings.Add("CodePointBottomInsideBase", ElsaNo.CodesSpecific.Codes.Base_Inside.Code)
        cStrings.Add("CodePointBottomOutsideBase", ElsaNo.CodesSpecific.Codes.Base_Outside.Code)
        cStrings.Add("CodeLinkTop", ElsaNo.CodesSpecific.Codes.TopCurb.Code)
        cStrings.Add("CodeLinkDatum", ElsaNo.CodesSpecific.Codes.Datum.Code)
        cStrings.Add("CodeShapeCurb", ElsaNo.CodesSpecific.Codes.Curb.Code)
        cStrings.Add("CodeShapeBase", ElsaNo.CodesSpecific.Codes.Base.Code)

    End Sub

    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As ACR.CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)

        Dim cDoubles As ACR.ParamDoubleCollection = corridorState.ParamsDouble
        'Code added for PRG 312
        Dim p_Slope As ACR.IParam
        ' Slope is also added in GetInputParametersImplement. Here it gets a display name and
        ' output access.
        p_Slope = cDoubles.Add("Slope", SlopeDefault)
        p_Slope.DisplayName = "Adjacent Lane Slope"
        If p_Slope IsNot Nothing Then
            p_Slope.Access = ACR.ParamAccessType.Output
        End If

    End Sub

    ''' <summary>
    ''' Runs for each section being drawn. Every point is placed by chaining offsets and elevations
    ''' from a first point at (0,0).
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As ACR.CorridorState)
        Dim cPoints As PointCollection = corridorState.Points
        Dim cLinks As LinkCollection = corridorState.Links
        Dim cShapes As ShapeCollection = corridorState.Shapes
        Dim cParamsAutomaticVariables As ACR.ParamLongCollection = corridorState.ParamsLong
        Dim cParamsInputVariables As ACR.ParamDoubleCollection = corridorState.ParamsDouble
        Dim cParamsStaticVariables As ACR.ParamStringCollection = corridorState.ParamsString
        Dim cParamsOffsetTarget As ACR.ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        'Roadway Structure Standard---------------------------------------
        'CurbGutter---------------------------------------

        '--Collect Input and Static Parameters

        Dim p_Side As Integer
        ' Each parameter read below follows this pattern: if the lookup throws, the matching
        ' default constant or field is used instead, so the section is still drawn with default
        ' values.
        Try
            p_Side = cParamsAutomaticVariables.Value("Side")
        Catch ex As Exception
            p_Side = SideDefault
        End Try

        Dim p_LookInPoint As Integer
        Try
            p_LookInPoint = cParamsAutomaticVariables.Value("InsertionPoint")
        Catch ex As Exception
            p_LookInPoint = InsertionPointDefault
        End Try

        Dim p_CurbType As Integer
        Try
            p_CurbType = cParamsAutomaticVariables.Value("CurbType")
        Catch ex As Exception
            p_CurbType = CurbTypeDefault
        End Try


        'add code for Drop Curb Trigger Line
        Dim alId As ObjectId
        Dim Startpt As PointInMem
        ' The drop-curb check runs only outside Layout mode. In Layout the curb type stays as
        ' entered.
        If corridorState.Mode <> CorridorMode.Layout Then
            'This code will change to Drop Curb if the Station beyond the drop distance for each side.
            'Scroll along the current alignment to the left or right by specified drop distance
            'If the corresponding point on the  Drop Curb trigger line is beyond the point on the drive alignment Then
            'change to drop curbs.
            Startpt = New PointInMem()
            ' Supplies the alignment id and the origin station and offset at which the trigger
            ' test below is evaluated.
            ElsaNo.FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, alId, Startpt)
            Dim database As ACADDB.Database = ACADDB.HostApplicationServices.WorkingDatabase
            Dim ts As ACADDB.TransactionManager = database.TransactionManager
            Dim alignment As ACDB.Alignment = ts.GetObject(alId, ACADDB.OpenMode.ForRead, False)

            Dim pt1X, pt1Y, pt2X As Double
            Dim Trigger As WidthOffsetTarget = Nothing
            Dim LoopBack As Double = Startpt.Offset
            Try
                Trigger = cParamsOffsetTarget.Value("DropCurbTrigger")
                'This will only calculate the offset to the same alignment or one that is at the same point (no curves)
                If Trigger IsNot Nothing Then
                    ' When the offset test succeeds, types 0 to 2 are raised by 3 to their
                    ' drop-curb rows in the table below, e.g. CurbType 1 becomes 4. Types 3 and
                    ' above are left alone. A missing target, or any exception in this block,
                    ' leaves the type unchanged.
                    If ElsaNo.FDOTSAUtilities.CalcAlignmentOffsetToThisAlignment(alId, Startpt.Station, Trigger, p_Side, pt1X, pt1Y, pt2X) Then
                        'Switch to drop curb template
                        If p_CurbType < 3 Then p_CurbType = p_CurbType + 3
                    Else
                        p_CurbType = p_CurbType 'try setting for debugging
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        'End of code addition

        Dim p_Bottom As Integer
        Try
            p_Bottom = cParamsAutomaticVariables.Value("FlatBottom")
        Catch ex As Exception
            p_Bottom = FlatBottomDefault
        End Try

        Dim p_Sign As Double
        ' Side 1 gives -1, which mirrors every horizontal step below to the other side of the
        ' insertion point. Any other Side value draws with +1.
        If p_Side = 1 Then
            p_Sign = -1
        Else
            p_Sign = 1
        End If

        Dim p_Slope As Double
        Try
            ' Slope tilts the curb bottom and the base top only when FlatBottom is nonzero.
            p_Slope = cParamsInputVariables.Value("Slope")
        Catch ex As Exception
            p_Slope = SlopeDefault
        End Try

        Dim p_BaseDepth As Double
        Try
            p_BaseDepth = cParamsInputVariables.Value("BaseDepth")
        Catch ex As Exception
            p_BaseDepth = BaseDepthDefault
        End Try

        Dim p_BaseExtension As Double
        Try
            p_BaseExtension = cParamsInputVariables.Value("BaseExtension")
        Catch ex As Exception
            p_BaseExtension = BaseExtensionDefault
        End Try

        Dim p_CodePointLip As String
        Try
            p_CodePointLip = cParamsStaticVariables.Value("CodePointLip")
        Catch ex As Exception
            p_CodePointLip = CodePointLipDefault
        End Try

        Dim p_CodePointFlowLine As String
        Try
            p_CodePointFlowLine = cParamsStaticVariables.Value("CodePointFlowLine")
        Catch ex As Exception
            p_CodePointFlowLine = CodePointFlowLineDefault
        End Try

        Dim p_CodePointFace As String
        Try
            p_CodePointFace = cParamsStaticVariables.Value("CodePointFace")
        Catch ex As Exception
            p_CodePointFace = CodePointFaceDefault
        End Try

        Dim p_CodePointBack As String
        Try
            p_CodePointBack = cParamsStaticVariables.Value("CodePointBack")
        Catch ex As Exception
            p_CodePointBack = CodePointBackDefault
        End Try

        Dim p_CodePointBottomInside As String
        Try
            p_CodePointBottomInside = cParamsStaticVariables.Value("CodePointBottomInside")
        Catch ex As Exception
            p_CodePointBottomInside = CodePointBottomInsideDefault
        End Try

        Dim p_CodePointBottomOutside As String
        Try
            p_CodePointBottomOutside = cParamsStaticVariables.Value("CodePointBottomOutside")
        Catch ex As Exception
            p_CodePointBottomOutside = CodePointBottomOutsideDefault
        End Try

        Dim p_CodePointBottomInsideBase As String
        Try
            p_CodePointBottomInsideBase = cParamsStaticVariables.Value("CodePointBottomInsideBase")
        Catch ex As Exception
            p_CodePointBottomInsideBase = CodePointBottomInsideBaseDefault
        End Try

        Dim p_CodePointBottomOutsideBase As String
        Try
            p_CodePointBottomOutsideBase = cParamsStaticVariables.Value("CodePointBottomOutsideBase")
        Catch ex As Exception
            p_CodePointBottomOutsideBase = CodePointBottomOutsideBaseDefault
        End Try

        Dim p_CodeLinkTop As String
        Try
            p_CodeLinkTop = cParamsStaticVariables.Value("CodeLinkTop")
        Catch ex As Exception
            p_CodeLinkTop = CodeLinkTopDefault
        End Try

        Dim p_CodeLinkDatum As String
        Try
            p_CodeLinkDatum = cParamsStaticVariables.Value("CodeLinkDatum")
        Catch ex As Exception
            p_CodeLinkDatum = CodeLinkDatumDefault
        End Try

        Dim p_CodeShapeCurb As String
        Try
            p_CodeShapeCurb = cParamsStaticVariables.Value("CodeShapeCurb")
        Catch ex As Exception
            p_CodeShapeCurb = CodeShapeCurbDefault
        End Try

        Dim p_CodeShapeBase As String
        Try
            p_CodeShapeBase = cParamsStaticVariables.Value("CodeShapeBase")
        Catch ex As Exception
            p_CodeShapeBase = CodeShapeBaseDefault
        End Try

        '--Declare Variables
        Dim pPoints(5) As Point
        ' The six points and six links form the curb outline as one closed loop. The base uses
        ' four links, and only indexes 0 to 3 of pPointsBase are filled.
        Dim pLinks(5) As Link
        Dim pPointsBase(4) As Point
        Dim pLinksBase(3) As Link

        Dim pCurbObjects As CurbDimensions

        ' Rows 3 to 5 have zero Top and TopDep, so the face point lands on the back point and the
        ' top becomes one slope from back to flow line. A CurbType outside 0 to 7 matches no case
        ' and leaves every dimension at zero, because the structure starts zeroed.
        Select Case p_CurbType 'Dimensions from Lookup Table
            Case 0
                pCurbObjects.Lip = 7 / 12
                pCurbObjects.Front = 1 / 2
                pCurbObjects.Bottom = 1.3333333333333333
                pCurbObjects.Back = 11 / 12
                pCurbObjects.Top = 3 / 4
                pCurbObjects.TopDep = 0.25
                pCurbObjects.Face = 5 / 12
                pCurbObjects.Gutter = 3 / 4


            Case 1
                pCurbObjects.Lip = 1.5
                pCurbObjects.Front = 5 / 8
                pCurbObjects.Bottom = 2.25
                pCurbObjects.Back = 11 / 12
                pCurbObjects.Top = 3 / 4
                pCurbObjects.TopDep = 1 / 4
                pCurbObjects.Face = 5 / 12
                pCurbObjects.Gutter = 3 / 4


            Case 2
                pCurbObjects.Lip = 1.3333333333333333
                pCurbObjects.Front = 5 / 8
                pCurbObjects.Bottom = 2.0
                pCurbObjects.Back = 1
                pCurbObjects.Top = 1 / 2
                pCurbObjects.TopDep = 0
                pCurbObjects.Face = 1 / 2
                pCurbObjects.Gutter = 2 / 3


            Case 3
                pCurbObjects.Lip = 7 / 12
                pCurbObjects.Front = 1 / 2
                pCurbObjects.Bottom = 1.3333333333333333
                pCurbObjects.Back = 1 / 2
                pCurbObjects.Top = 0
                pCurbObjects.TopDep = 0
                pCurbObjects.Face = 1 / 24
                pCurbObjects.Gutter = 3 / 4

            Case 4
                pCurbObjects.Lip = 1.5
                pCurbObjects.Front = 5 / 8
                pCurbObjects.Bottom = 2.25
                pCurbObjects.Back = 5 / 8
                pCurbObjects.Top = 0
                pCurbObjects.TopDep = 0
                pCurbObjects.Face = 1 / 12
                pCurbObjects.Gutter = 3 / 4

            Case 5
                pCurbObjects.Lip = 1.3333333333333333
                pCurbObjects.Front = 5 / 8
                pCurbObjects.Bottom = 2.0
                pCurbObjects.Back = 5 / 8
                pCurbObjects.Top = 0
                pCurbObjects.TopDep = 0
                pCurbObjects.Face = 1 / 12
                pCurbObjects.Gutter = 2 / 3

            Case 6
                pCurbObjects.Lip = 2
                pCurbObjects.Front = 7 / 12
                pCurbObjects.Bottom = 3.5
                pCurbObjects.Back = 7 / 12
                pCurbObjects.Top = 1
                pCurbObjects.TopDep = 1 / 4
                pCurbObjects.Face = 1 / 4
                pCurbObjects.Gutter = 1.5

            Case 7
                pCurbObjects.Lip = 1.5
                pCurbObjects.Front = 3 / 4
                pCurbObjects.Bottom = 2.25
                pCurbObjects.Back = 1
                pCurbObjects.Top = 3 / 4
                pCurbObjects.TopDep = 1 / 12
                pCurbObjects.Face = 1 / 4
                pCurbObjects.Gutter = 3 / 4

        End Select


        Select Case p_LookInPoint
            ' Insertion point 0 puts the lip at the origin and walks down the front, across the
            ' bottom, up the back, then back over the top to the flow line. For CurbType 0 on the
            ' right side (sign +1) with a level bottom: lip (0,0), bottom inside (0,-0.5), bottom
            ' outside (1.333,-0.5), back (1.333,0.417), face (0.583,0.167), flow line (0.583,0).
            Case 0
                '--Add Points
                pPoints(0) = cPoints.Add(0, 0, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointLip, ","))
                pPoints(1) = cPoints.Add(pPoints(0).Offset, pPoints(0).Elevation - pCurbObjects.Front, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomInside, ","))
                ' FlatBottom 0 keeps the bottom level. Any other value moves the outside bottom by
                ' Slope times Bottom, e.g. -0.02 x 1.333 = -0.027.
                If p_Bottom = 0 Then
                    pPoints(2) = cPoints.Add(pPoints(1).Offset + (pCurbObjects.Bottom * p_Sign), pPoints(1).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomOutside, ","))
                Else
                    pPoints(2) = cPoints.Add(pPoints(1).Offset + (pCurbObjects.Bottom * p_Sign), pPoints(1).Elevation + p_Slope * pCurbObjects.Bottom, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomOutside, ","))
                End If
                pPoints(3) = cPoints.Add(pPoints(2).Offset, pPoints(2).Elevation + pCurbObjects.Back, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBack, ","))
                pPoints(4) = cPoints.Add(pPoints(3).Offset - (pCurbObjects.Top * p_Sign), pPoints(3).Elevation - pCurbObjects.TopDep, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointFace, ","))
                ' The flow line sits Gutter from the back horizontally and Face below the back
                ' top, because the face point has already taken Top and TopDep of those totals.
                pPoints(5) = cPoints.Add(pPoints(4).Offset - ((pCurbObjects.Gutter - pCurbObjects.Top) * p_Sign), pPoints(4).Elevation - (pCurbObjects.Face - pCurbObjects.TopDep), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointFlowLine, ","))

                '--Add Links
                pLinks(0) = cLinks.Add(pPoints(0), pPoints(1))
                ' With a base, the curb bottom link gets no code. With BaseDepth 0 it carries the
                ' datum code instead, so one bottom link carries the datum either way.
                If p_BaseDepth <> 0 Then
                    pLinks(1) = cLinks.Add(pPoints(1), pPoints(2))
                Else
                    pLinks(1) = cLinks.Add(pPoints(1), pPoints(2), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkDatum, ","))
                End If
                pLinks(2) = cLinks.Add(pPoints(2), pPoints(3))
                pLinks(3) = cLinks.Add(pPoints(3), pPoints(4), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkTop, ","))
                pLinks(4) = cLinks.Add(pPoints(4), pPoints(5), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkTop, ","))
                ' This closing link, from flow line back to lip, completes the loop the curb shape
                ' is built from.
                pLinks(5) = cLinks.Add(pPoints(5), pPoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkTop, ","))

                'Draw Base
                If p_BaseDepth <> 0 Then

                    ' The base reuses the curb's bottom inside point, so the base top lies along
                    ' the curb bottom and runs BaseExtension past the bottom outside point. With
                    ' CurbType 0, extension 0.333 and depth 0.667, the base corners are (0,-0.5),
                    ' (1.667,-0.5), (1.667,-1.167) and (0,-1.167).
                    pPointsBase(0) = pPoints(1)
                    If p_Bottom = 0 Then
                        pPointsBase(1) = cPoints.Add(pPoints(2).Offset + (p_BaseExtension * p_Sign), pPoints(2).Elevation, "")
                    Else
                        ' The extension follows the same slope as the curb bottom, so the base top
                        ' stays on one line.
                        pPointsBase(1) = cPoints.Add(pPoints(2).Offset + (p_BaseExtension * p_Sign), pPoints(2).Elevation + (p_BaseExtension * p_Slope), "")
                    End If
                    ' The base bottom corners sit BaseDepth straight below the two top corners, so
                    ' the base tilts with the curb bottom when the bottom slopes.
                    pPointsBase(2) = cPoints.Add(pPointsBase(1).Offset, pPointsBase(1).Elevation - p_BaseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomOutsideBase, ","))
                    pPointsBase(3) = cPoints.Add(pPointsBase(0).Offset, pPointsBase(0).Elevation - p_BaseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomInsideBase, ","))

                    pLinksBase(0) = cLinks.Add(pPointsBase(0), pPointsBase(1))
                    pLinksBase(1) = cLinks.Add(pPointsBase(1), pPointsBase(2))
                    pLinksBase(2) = cLinks.Add(pPointsBase(2), pPointsBase(3), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkDatum, ","))
                    pLinksBase(3) = cLinks.Add(pPointsBase(3), pPointsBase(0))
                End If

            ' Insertion point 1 puts the back of curb at the origin. Back is dropped first, and
            ' Front is climbed at the far end to reach the lip. For the same CurbType 0 right-side
            ' case: back (0,0), bottom inside (0,-0.917), bottom outside (1.333,-0.917), lip
            ' (1.333,-0.417), face (0.75,-0.25), flow line (0.75,-0.417), which mirrors case 0
            ' across the curb. InsertionPoint values other than 0 and 1 add no points or links.
            Case 1
                '--Add Points
                pPoints(0) = cPoints.Add(0, 0, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBack, ","))
                pPoints(1) = cPoints.Add(pPoints(0).Offset, pPoints(0).Elevation - pCurbObjects.Back, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomInside, ","))
                If p_Bottom = 0 Then
                    pPoints(2) = cPoints.Add(pPoints(1).Offset + (pCurbObjects.Bottom * p_Sign), pPoints(1).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomOutside, ","))
                Else
                    pPoints(2) = cPoints.Add(pPoints(1).Offset + (pCurbObjects.Bottom * p_Sign), pPoints(1).Elevation + p_Slope * pCurbObjects.Bottom, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomOutside, ","))
                End If
                pPoints(3) = cPoints.Add(pPoints(2).Offset, pPoints(2).Elevation + pCurbObjects.Front, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointLip, ","))
                ' Unlike case 0, the face point is measured from the back point at the origin and
                ' steps outward rather than back.
                pPoints(4) = cPoints.Add(pPoints(0).Offset + (pCurbObjects.Top * p_Sign), pPoints(0).Elevation - pCurbObjects.TopDep, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointFace, ","))
                pPoints(5) = cPoints.Add(pPoints(4).Offset + ((pCurbObjects.Gutter - pCurbObjects.Top) * p_Sign), pPoints(4).Elevation - (pCurbObjects.Face - pCurbObjects.TopDep), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointFlowLine, ","))

                '--Add Links
                pLinks(0) = cLinks.Add(pPoints(0), pPoints(1))
                If p_BaseDepth <> 0 Then
                    pLinks(1) = cLinks.Add(pPoints(1), pPoints(2))
                Else
                    pLinks(1) = cLinks.Add(pPoints(1), pPoints(2), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkDatum, ","))
                End If
                pLinks(2) = cLinks.Add(pPoints(2), pPoints(3))
                ' The top links run lip, flow line, face, back, so the six links still close into
                ' one loop.
                pLinks(3) = cLinks.Add(pPoints(3), pPoints(5), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkTop, ","))
                pLinks(4) = cLinks.Add(pPoints(5), pPoints(4), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkTop, ","))
                pLinks(5) = cLinks.Add(pPoints(4), pPoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkTop, ","))

                'Draw Base
                If p_BaseDepth <> 0 Then

                    ' The base is built exactly as in case 0, hanging from this case's bottom
                    ' inside point.
                    pPointsBase(0) = pPoints(1)
                    If p_Bottom = 0 Then
                        pPointsBase(1) = cPoints.Add(pPoints(2).Offset + (p_BaseExtension * p_Sign), pPoints(2).Elevation, "")
                    Else
                        pPointsBase(1) = cPoints.Add(pPoints(2).Offset + (p_BaseExtension * p_Sign), pPoints(2).Elevation + (p_BaseExtension * p_Slope), "")
                    End If
                    pPointsBase(2) = cPoints.Add(pPointsBase(1).Offset, pPointsBase(1).Elevation - p_BaseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomOutsideBase, ","))
                    pPointsBase(3) = cPoints.Add(pPointsBase(0).Offset, pPointsBase(0).Elevation - p_BaseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodePointBottomInsideBase, ","))

                    pLinksBase(0) = cLinks.Add(pPointsBase(0), pPointsBase(1))
                    pLinksBase(1) = cLinks.Add(pPointsBase(1), pPointsBase(2))
                    pLinksBase(2) = cLinks.Add(pPointsBase(2), pPointsBase(3), ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeLinkDatum, ","))
                    pLinksBase(3) = cLinks.Add(pPointsBase(3), pPointsBase(0))

                End If

        End Select

        '--Add Shape
        Dim pShape As ACDB.Shape
        ' The curb shape takes all six curb links in loop order. The base shape is added only when
        ' a base was drawn, matching the BaseDepth test above.
        pShape = cShapes.Add(pLinks, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeShapeCurb, ","))
        If p_BaseDepth <> 0 Then
            pShape = cShapes.Add(pLinksBase, ElsaNo.FDOTSAUtilities.FormatCodes(p_CodeShapeBase, ","))
        End If

    End Sub

    ''' <summary>
    ''' Holds the dimensions of one curb type. As DrawImplement uses them: Front and Back are the
    ''' heights at the lip and at the back, and Bottom is the bottom width. Top and TopDep are the
    ''' horizontal run and drop from the back to the face point. Gutter and Face are the total run
    ''' and drop from the back to the flow line.
    ''' </summary>
    Public Structure CurbDimensions 'Lookup Dimensions
        Dim Lip As Double
        Dim Front As Double
        Dim Bottom As Double
        Dim Back As Double
        Dim Top As Double
        Dim TopDep As Double
        Dim Face As Double
        Dim Gutter As Double
    End Structure

End Class

' Builds a curb-and-gutter cross-section for an Autodesk Civil 3D corridor subassembly, with an
' optional rectangular base under the curb. The three registration overrides declare the input
' parameters, a drop-curb target name and a Slope output. DrawImplement reads each parameter back
' and uses the class default whenever a read throws. Outside layout mode it can switch the curb to
' its flush variant when the drop-curb target resolves, and it can replace the slope with
' superelevation from the baseline alignment. The final slope and insertion point then set the
' curb height and one of two point layouts, which are joined into a closed curb shape and, when
' BaseDepth is nonzero, a closed base shape.
Option Strict On
Option Explicit On
Option Infer On


Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Land.DatabaseServices
Imports Autodesk.Civil.Runtime

Imports ElsaNo
Imports ElsaNo.CodesSpecific.Codes

''' <summary>
''' Subassembly whose parameter set and drawing run through the SATemplate overrides.
''' GetFrontCurbHeightFromSlope is the one helper, and DrawImplement calls it only for positive
''' slopes.
''' </summary>
Public Class CurbGutterFixed
	Inherits ElsaNo.SATemplate

	'InputParameter Defaults
	Private Const SideDefault As Integer = 0
	''' <summary>
	''' Insertion point 0 starts the section at the lip code and 1 starts it at the back code, as
	''' the two cases in DrawImplement show.
	''' </summary>
	Private Const InsertionPointDefault As Integer = 0
	''' <summary>
	''' Curb types 0 to 2 are raised profiles and 3 to 5 are their flush forms, reached by adding 3
	''' when the drop-curb trigger resolves. Types 6 and 7 have no flush form.
	''' </summary>
	Private Const CurbTypeDefault As Integer = 0
	Private Const SuperElevationTypeDefault As Integer = 0

	''' <summary>
	''' This default is negative, so without superelevation DrawImplement takes the slope &lt;= 0
	''' path and uses FntTyp as the front height.
	''' </summary>
	Private Const SlopeDefault As Double = -0.02
	Private Const BaseDepthDefault As Double = 0.667
	Private Const BaseExtensionDefault As Double = 0.333
	''' <summary>
	''' These code defaults are instance fields read from the Codes table, not constants. Each
	''' DrawImplement read that throws falls back to them.
	''' </summary>
	Private CodePointLipDefault As String = ElsaNo.CodesSpecific.Codes.Flange.Code
	Private CodePointFlowLineDefault As String = ElsaNo.CodesSpecific.Codes.Flowline_Gutter.Code
	Private CodePointFaceDefault As String = ElsaNo.CodesSpecific.Codes.Face_Curb.Code
	Private CodePointBackDefault As String = ElsaNo.CodesSpecific.Codes.BackCurb.Code
	Private CodePointBottomInsideDefault As String = ElsaNo.CodesSpecific.Codes.BottomCurb.Code
	''' <summary>
	''' Bottom inside and bottom outside share the same default code, so both bottom corners are
	''' coded alike unless overridden.
	''' </summary>
	Private CodePointBottomOutsideDefault As String = ElsaNo.CodesSpecific.Codes.BottomCurb.Code
	Private CodePointBottomInsideBaseDefault As String = ElsaNo.CodesSpecific.Codes.Base_Inside.Code
	Private CodePointBottomOutsideBaseDefault As String = ElsaNo.CodesSpecific.Codes.Base_Outside.Code
	Private CodeLinkTopDefault As String = ElsaNo.CodesSpecific.Codes.TopCurb.Code
	Private CodeLinkDatumDefault As String = ElsaNo.CodesSpecific.Codes.Datum.Code
	Private CodeShapeCurbDefault As String = ElsaNo.CodesSpecific.Codes.Curb.Code
	Private CodeShapeBaseDefault As String = ElsaNo.CodesSpecific.Codes.Base.Code

	''' <summary>
	''' Curb profile measurements filled per curb type in DrawImplement. A curbType outside 0 to 7
	''' matches no Case, so every field keeps the structure's default of zero.
	''' </summary>
	Structure CurbDimensions
		Dim Lip As Double			'Distance from CurbTop to FlangeDecision
		''' <summary>
		''' Front height used when slope is not positive. In the insertion point 1 layout it is also
		''' the lip height above the outside bottom corner.
		''' </summary>
		Dim FntTyp As Double
		''' <summary>
		''' Lower bound applied to the height computed from a positive slope.
		''' </summary>
		Dim FntMin As Double
		Dim Bottom As Double		'Distance from outside surface of curb flow line to bottom of curb
		Dim Back As Double			'Distance from outside surface of curb flow line to TopBack
		Dim Top As Double			'Distance from TopFace to TopBack
		Dim TopDep As Double		'Depth of Side sloped face at top of curb
		Dim Face As Double			'Distance from TopFace to flow line in gutter
		Dim Gutter As Double		'Distance from TopFace to CustomControlLine
	End Structure

	''' <summary>
	''' Registers the DropCurbTrigger name after the base class names. DrawImplement later reads an
	''' offset target under the same name.
	''' </summary>
	Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
		MyBase.GetLogicalNamesImplement(corridorState)
		Dim paramDropCurbTrigger As IParam = corridorState.ParamsLong.Add("DropCurbTrigger", 4)
		paramDropCurbTrigger.DisplayName = "Drop Curb Trigger Line"
	End Sub

	''' <summary>
	''' Declares every input with the class defaults. The names must match the strings DrawImplement
	''' reads, or those reads fall back to defaults.
	''' </summary>
	Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
		MyBase.GetInputParametersImplement(corridorState)
		Dim inputLongs As ParamLongCollection = corridorState.ParamsLong
		inputLongs.Add("Side", SideDefault)
		inputLongs.Add("InsertionPoint", InsertionPointDefault)
		inputLongs.Add("CurbType", CurbTypeDefault)
		inputLongs.Add("SuperElevationType", SuperElevationTypeDefault)

		Dim inputDoubles As ParamDoubleCollection = corridorState.ParamsDouble
		inputDoubles.Add("Slope", SlopeDefault)
		inputDoubles.Add("BaseDepth", BaseDepthDefault)
		inputDoubles.Add("BaseExtension", BaseExtensionDefault)

		Dim inputStrings As ParamStringCollection = corridorState.ParamsString
		inputStrings.Add("CodePointLip", CodePointLipDefault)
		inputStrings.Add("CodePointFlowLine", CodePointFlowLineDefault)
		inputStrings.Add("CodePointFace", CodePointFaceDefault)
		inputStrings.Add("CodePointBack", CodePointBackDefault)
		inputStrings.Add("CodePointBottomInside", CodePointBottomInsideDefault)
		inputStrings.Add("CodePointBottomOutside", CodePointBottomOutsideDefault)
		inputStrings.Add("CodePointBottomInsideBase", CodePointBottomInsideBaseDefault)
		inputStrings.Add("CodePointBottomOutsideBase", CodePointBottomOutsideBaseDefault)
		inputStrings.Add("CodeLinkTop", CodeLinkTopDefault)
		inputStrings.Add("CodeLinkDatum", CodeLinkDatumDefault)
		inputStrings.Add("CodeShapeCurb", CodeShapeCurbDefault)
		inputStrings.Add("CodeShapeBase", CodeShapeBaseDefault)
	End Sub

	''' <summary>
	''' Adds Slope as an output parameter, so the value DrawImplement writes back after
	''' superelevation is exposed to the corridor.
	''' </summary>
	Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
		MyBase.GetOutputParametersImplement(corridorState)
		Dim outDoubles As IParam
		outDoubles = corridorState.ParamsDouble.Add("Slope", SlopeDefault)
		outDoubles.DisplayName = "Adjacent Lane Slope"
		If outDoubles IsNot Nothing Then outDoubles.Access = ParamAccessType.Output
	End Sub

	''' <summary>
	''' Reads the parameters, adjusts curb type and slope from the alignment, picks the curb
	''' dimensions and front height, then adds points, links and shapes in that order. Later steps
	''' depend on the curb type and slope fixed earlier.
	''' </summary>
	Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
		Dim corridorPoints As PointCollection = corridorState.Points
		Dim corridorLinks As LinkCollection = corridorState.Links
		Dim corridorShapes As ShapeCollection = corridorState.Shapes
		Dim corridorParametersLong As ParamLongCollection = corridorState.ParamsLong
		Dim corridorParametersDouble As ParamDoubleCollection = corridorState.ParamsDouble
		Dim corridorParametersString As ParamStringCollection = corridorState.ParamsString
		Dim corridorParametersOffsetTargets As ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget

		Dim Side As Integer
		Dim insertionPoint As Integer
		Dim curbType As Integer
		Dim superElevationType As Integer
		Dim slope As Double
		Dim sloteMulitiplier As Double
		Dim baseDepth As Double
		Dim baseExtension As Double
		Dim codePointLip As String
		Dim codePointFlowLine As String
		Dim codePointFace As String
		Dim codePointBack As String
		Dim codePointBottomInside As String
		Dim codePointBottomOutside As String
		Dim codePointBottomInsideBase As String
		Dim codePointBottomOutsideBase As String
		Dim codeLinkTop As String
		Dim codeLinkDatum As String
		Dim codeShapeCurb As String
		Dim codeShapeBase As String


		Try
			' Each parameter read sits in its own Try, so one missing or bad value falls back to
			' its default without affecting the others.
			Side = corridorParametersLong.Value("Side")
		Catch ex As Exception
			Side = SideDefault
		End Try
		Try
			insertionPoint = corridorParametersLong.Value("InsertionPoint")
		Catch ex As Exception
			insertionPoint = InsertionPointDefault
		End Try
		Try
			curbType = corridorParametersLong.Value("CurbType")
		Catch ex As Exception
			curbType = CurbTypeDefault
		End Try
		Try
			superElevationType = corridorParametersLong.Value("SuperElevationType")
		Catch ex As Exception
			superElevationType = SuperElevationTypeDefault
		End Try

		Try
			slope = corridorParametersDouble.Value("Slope")
		Catch ex As Exception
			slope = SlopeDefault
			' Do not need to populate ParamsDouble.Add("Slope", SlopeDefault) during callback,
			' value already calculated and stored in ParamsDouble.Value("Slope") for subsequent
			' corridor states unless a corrective action changes the value or default adjusts this
			' value.
		End Try

		'Get alignment from assembly baseline alignment to obtain SuperElevation
		'This condition avoids alignment calculations when the subassembly is drawn in layout mode.
		If corridorState.Mode <> CorridorMode.Layout Then

			Dim alignmentId As ObjectId
			Dim origin As New PointInMem()
			' Fills alignmentId and origin for the baseline. The id feeds the drop-curb offset
			' calculation, and the opened alignment is used only for the superelevation lookup.
			FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, alignmentId, origin)
			Dim baselineAlignment As Alignment = CType(HostApplicationServices.WorkingDatabase.TransactionManager.GetObject(alignmentId, OpenMode.ForRead, False), Alignment)

			'Convert Drop Curb Trigger Offset to Current Offset with Alignment
			Dim dropCurbTriggerOffset As Double
			Dim dropCurbTriggerX As Double
			Dim dropCurbTriggerY As Double
			' Stays Nothing if the target read fails. Any exception in this block leaves curbType
			' unchanged.
			Dim dropCurbTrigger As WidthOffsetTarget = Nothing
			Dim assemblyOffset As Double = origin.Offset

			Try
				dropCurbTrigger = corridorParametersOffsetTargets.Value("DropCurbTrigger")
				'Check DropCurbTrigger for Null Object
				If dropCurbTrigger Is Nothing Then
					'Do Nothing
				Else
					' When the trigger resolves at this station on the given side, raised types 0,
					' 1 and 2 become flush types 3, 4 and 5. Shoulder types 6 and 7 are left as
					' they are. The offset and coordinate outputs are not used below.
					If ElsaNo.FDOTSAUtilities.CalcAlignmentOffsetToThisAlignment(alignmentId, origin.Station, dropCurbTrigger, CType(Side, AlignmentSide), dropCurbTriggerOffset, dropCurbTriggerX, dropCurbTriggerY) Then
						'Only non-flush Curb Types (less than 3) are changed
						If curbType < 3 Then
							'Change Curb Type to its flush type to make drop curb
							curbType += 3
						End If
					End If
				End If

			Catch ex As Exception

			End Try

			'Get Superelevation if possible
			If superElevationType = 0 Then
				' No Super Elevation
			Else
				Try
					' A nonzero superelevation type replaces the parameter slope. If the lookup
					' throws, slope keeps the value read from the parameters.
					slope = FDOTSAUtilities.GetSuperElevation(corridorState, baselineAlignment, Side, superElevationType)
					'If slope is opposite direction, get the negative
					If insertionPoint = 1 Then
						' With insertion point 1 the section is built starting from the back, so
						' the sign of the lane slope is reversed.
						slope *= -1
					End If
				Catch ex As Exception

				End Try
			End If
		End If

		' Stores the final slope, after any superelevation override and sign flip, under the name
		' registered as the output.
		corridorParametersDouble.Add("Slope", slope)

		' Side 1 mirrors every horizontal step to negative offsets. Elevation changes from slope
		' are not mirrored.
		If Side = 1 Then
			sloteMulitiplier = -1.0
		Else
			sloteMulitiplier = 1.0
		End If

		Try
			baseDepth = corridorParametersDouble.Value("BaseDepth")
		Catch ex As Exception
			baseDepth = BaseDepthDefault
		End Try

		Try
			baseExtension = corridorParametersDouble.Value("BaseExtension")
		Catch ex As Exception
			baseExtension = BaseExtensionDefault
		End Try

		Try
			codePointLip = corridorParametersString.Value("CodePointLip")
		Catch ex As Exception
			codePointLip = CodePointLipDefault
		End Try

		Try
			codePointFlowLine = corridorParametersString.Value("CodePointFlowLine")
		Catch ex As Exception
			codePointFlowLine = CodePointFlowLineDefault
		End Try

		Try
			codePointFace = corridorParametersString.Value("CodePointFace")
		Catch ex As Exception
			codePointFace = CodePointFaceDefault
		End Try

		Try
			codePointBack = corridorParametersString.Value("CodePointBack")
		Catch ex As Exception
			codePointBack = CodePointBackDefault
		End Try

		Try
			codePointBottomInside = corridorParametersString.Value("CodePointBottomInside")
		Catch ex As Exception
			codePointBottomInside = CodePointBottomInsideDefault
		End Try

		Try
			codePointBottomOutside = corridorParametersString.Value("CodePointBottomOutside")
		Catch ex As Exception
			codePointBottomOutside = CodePointBottomOutsideDefault
		End Try

		Try
			codePointBottomInsideBase = corridorParametersString.Value("CodePointBottomInsideBase")
		Catch ex As Exception
			codePointBottomInsideBase = CodePointBottomInsideBaseDefault
		End Try

		Try
			codePointBottomOutsideBase = corridorParametersString.Value("CodePointBottomOutsideBase")
		Catch ex As Exception
			codePointBottomOutsideBase = CodePointBottomOutsideBaseDefault
		End Try

		Try
			codeLinkTop = corridorParametersString.Value("CodeLinkTop")
		Catch ex As Exception
			codeLinkTop = CodeLinkTopDefault
		End Try

		Try
			codeLinkDatum = corridorParametersString.Value("CodeLinkDatum")
		Catch ex As Exception
			codeLinkDatum = CodeLinkDatumDefault
		End Try

		Try
			codeShapeCurb = corridorParametersString.Value("CodeShapeCurb")
		Catch ex As Exception
			codeShapeCurb = CodeShapeCurbDefault
		End Try

		Try
			codeShapeBase = corridorParametersString.Value("CodeShapeBase")
		Catch ex As Exception
			codeShapeBase = CodeShapeBaseDefault
		End Try

		' Only ever True for insertion point 0 with a positive slope. It then selects the layout
		' that climbs from the flow line to the back.
		Dim frontCurbIsGutter As Boolean = False

		'Create arrays for points and links
		Dim CurbPoints(5) As Point
		' Holds six closed-loop links, P0 to P5 and back, for the curb shape. BaseLinks holds the
		' four links of the base rectangle.
		Dim CurbLinks(5) As Link
		Dim BasePoints(4) As Point
		Dim BaseLinks(3) As Link

		' Local structure, zeroed until the Select below assigns it.
		Dim curb As CurbDimensions

		'Set Curb Dimensions
		Select Case curbType
			' Numbers are in drawing units per curb type. For example, type 0 gives a 0.5 front
			' height and 1.3333 bottom width.
			Case 0 'CurbTypeA	Type A low profile *ErrorPercent
				curb.Lip = 0.5833333333333334
				curb.FntTyp = 0.5
				curb.FntMin = 0.5
				curb.Bottom = 1.3333333333333333
				curb.Back = 0.9166666666666666
				curb.Top = 0.75
				curb.TopDep = 0.25
				curb.Face = 0.4166666666666667
				curb.Gutter = 0.75
			Case 1 'CurbTypeB	Type C standard profile	*ErrorPercent
				curb.Lip = 1.5			'ErrorPercent
				curb.FntTyp = 0.625
				curb.FntMin = 0.5
				curb.Bottom = 2.25
				curb.Back = 0.9166666666666666
				curb.Top = 0.75
				curb.TopDep = 0.25
				curb.Face = 0.4166666666666667
				curb.Gutter = 0.75
			Case 2 'CurbTypeC	Type D mountable	*ErrorPercent
				curb.Lip = 1.3333333333333333
				curb.FntTyp = 0.625
				curb.FntMin = 0.5
				curb.Bottom = 2			'ErrorPercent
				curb.Back = 1
				curb.Top = 0.5
				curb.TopDep = 0
				curb.Face = 0.5
				curb.Gutter = 0.6666666666666666
			' Flush variants lower Back and set Top to zero, so the top face collapses to a point
			' above the face.
			Case 3 'CurbTypeFA Flush A low profile
				curb.Lip = 0.5833333333333334
				curb.FntTyp = 0.5
				curb.FntMin = 0.5
				curb.Bottom = 1.3333333333333333
				curb.Back = 0.5
				curb.Top = 0			'ErrorPercent
				curb.TopDep = 0
				curb.Face = 0.041666666666666664
				curb.Gutter = 0.75
			Case 4 'CurbTypeFB Flush B standard profile	*ErrorPercent
				curb.Lip = 1.5
				curb.FntTyp = 0.625
				curb.FntMin = 0.5
				curb.Bottom = 2.25
				curb.Back = 0.625
				curb.Top = 0			'ErrorPercent
				curb.TopDep = 0
				curb.Face = 0.08333333333333333
				curb.Gutter = 0.75 			'ErrorPercent
			Case 5 'CurbTypeFC Flush C mountable *ErrorPercent
				curb.Lip = 1.3333333333333333
				curb.FntTyp = 0.625
				curb.FntMin = 0.5
				curb.Bottom = 2
				curb.Back = 0.625
				curb.Top = 0 			'ErrorPercent
				curb.TopDep = 0
				curb.Face = 0.08333333333333333
				curb.Gutter = 0.6666666666666666
			' Shoulder types have no flush form, since the drop-curb promotion only applies below
			' 3.
			Case 6 'CurbTypeShoulderA 4" Rounded Unmountable Curb
				curb.Lip = 2
				curb.FntTyp = 0.5833333333333334
				curb.FntMin = 0.5833333333333334
				curb.Bottom = 3.5
				curb.Back = 0.5833333333333334
				curb.Top = 1    		'ErrorPercent
				curb.TopDep = 0.25
				curb.Face = 0.25
				curb.Gutter = 1.5
			Case 7 'CurbTypeShoulderB 4" Rounded Mountable Curb
				curb.Lip = 1.5
				curb.FntTyp = 0.75
				curb.FntMin = 0.75
				curb.Bottom = 2.25
				curb.Back = 1
				curb.Top = 0.75 		'ErrorPercent
				curb.TopDep = 0.08333333333333333
				curb.Face = 0.25
				curb.Gutter = 0.75
		End Select

		' Drop from the start point to the inside bottom in the insertion point 0 layout. The
		' insertion point 1 layout uses curb.Back instead.
		Dim CurbHeightFromSlope As Double

		'Use slope to calculate CurbFace
		If slope > 0 Then
			' Example: type 0, slope 0.02 gives |0.02*0.5833 + 0.4167 - 0.9167| = 0.4883. That is
			' below FntMin 0.5, so the height becomes 0.5.
			If insertionPoint = 0 Then
				CurbHeightFromSlope = GetFrontCurbHeightFromSlope(slope, curb.Lip, curb.Face, curb.Back)
				frontCurbIsGutter = True
			Else
				' Passing -slope to the helper gives a non-positive value, so it returns -1.0 and
				' the clamp below raises the height to FntMin.
				CurbHeightFromSlope = GetFrontCurbHeightFromSlope(-slope, curb.Lip, curb.Face, curb.Back)
				frontCurbIsGutter = False
			End If
			' Keeps the computed height from falling below the profile minimum, which also absorbs
			' the -1.0 result.
			If CurbHeightFromSlope < curb.FntMin Then
				CurbHeightFromSlope = curb.FntMin
			End If
		Else
			frontCurbIsGutter = False
			' A flat or negative slope skips the helper and uses the typical front height
			' directly.
			CurbHeightFromSlope = curb.FntTyp
		End If

		' Values other than 0 and 1 add no points or links.
		Select Case insertionPoint
			Case 0 'Top 'Gutter

				'Create/Choose points to build BackCurb
				CurbPoints(0) = corridorPoints.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(codePointLip, ","))
				' Inside bottom lies straight below the lip. Example: type 0, slope -0.02, Side 0
				' puts P0 at (0,0) and P1 at (0,-0.5).
				CurbPoints(1) = corridorPoints.Add((CurbPoints(0).Offset), CurbPoints(0).Elevation - CurbHeightFromSlope, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomInside, ","))
				' The bottom follows the lane slope across the bottom width. Continuing the
				' example, P2 is at (1.3333, -0.5267).
				CurbPoints(2) = corridorPoints.Add((CurbPoints(1).Offset) + (curb.Bottom * sloteMulitiplier), CurbPoints(1).Elevation + (slope * curb.Bottom), ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomOutside, ","))

				'Create/Choose points to build RoadSurface
				'Depending on if Curb is FNT or a gutter, the points are different
				If frontCurbIsGutter = True Then

					' Gutter layout: the flow line is one lip width out at the lane slope. From
					' there the points step up to the face and back.
					CurbPoints(5) = corridorPoints.Add((CurbPoints(0).Offset) + (curb.Lip * sloteMulitiplier), CurbPoints(0).Elevation + (curb.Lip * slope), ElsaNo.FDOTSAUtilities.FormatCodes(codePointFlowLine, ","))
					CurbPoints(4) = corridorPoints.Add(CurbPoints(5).Offset + ((curb.Gutter - curb.Top) * sloteMulitiplier), CurbPoints(5).Elevation + (curb.Face - curb.TopDep), ElsaNo.FDOTSAUtilities.FormatCodes(codePointFace, ","))
					CurbPoints(3) = corridorPoints.Add(CurbPoints(4).Offset + (curb.Top * sloteMulitiplier), CurbPoints(4).Elevation + curb.TopDep, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBack, ","))
					' Marks the back point as the loop point, in both layouts of this case.
					CurbPoints(3).IsLoopPoint = True
				Else

					' Non-gutter layout: the back sits vertically above the outside bottom. In the
					' example P3 is at (1.3333, 0.39).
					CurbPoints(3) = corridorPoints.Add((CurbPoints(2).Offset), CurbPoints(2).Elevation + curb.Back, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBack, ","))
					CurbPoints(3).IsLoopPoint = True
					' Steps back across the top and down TopDep. In the example P4 is at (0.5833,
					' 0.14).
					CurbPoints(4) = corridorPoints.Add(CurbPoints(3).Offset - (curb.Top * sloteMulitiplier), CurbPoints(3).Elevation - curb.TopDep, ElsaNo.FDOTSAUtilities.FormatCodes(codePointFace, ","))
					' For type 0 Gutter equals Top, so P5 shares P4's offset. It lies Face -
					' TopDep lower, at (0.5833, -0.0267).
					CurbPoints(5) = corridorPoints.Add(CurbPoints(4).Offset - ((curb.Gutter - curb.Top) * sloteMulitiplier), CurbPoints(4).Elevation - (curb.Face - curb.TopDep), ElsaNo.FDOTSAUtilities.FormatCodes(codePointFlowLine, ","))
				End If


				'Create links for CurbLinks
				CurbLinks(0) = corridorLinks.Add(CurbPoints(0), CurbPoints(1), "")
				' The curb bottom carries the datum code only when there is no base. Otherwise the
				' base's bottom link carries it.
				If baseDepth <> 0 Then
					CurbLinks(1) = corridorLinks.Add(CurbPoints(1), CurbPoints(2), "")
				Else
					CurbLinks(1) = corridorLinks.Add(CurbPoints(1), CurbPoints(2), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkDatum, ","))
				End If

				' Links 3 to 5 close the loop back to P0 and all carry the top code.
				CurbLinks(2) = corridorLinks.Add(CurbPoints(2), CurbPoints(3), "")
				CurbLinks(3) = corridorLinks.Add(CurbPoints(3), CurbPoints(4), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))
				CurbLinks(4) = corridorLinks.Add(CurbPoints(4), CurbPoints(5), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))
				CurbLinks(5) = corridorLinks.Add(CurbPoints(5), CurbPoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))
				'Create base
				'only needed if basedepth <> 0
				If baseDepth <> 0 Then
					' The base shares the curb's inside bottom point, so the two shapes meet along
					' the curb bottom.
					BasePoints(0) = CurbPoints(1)
					' Continues the curb bottom line past P2 by baseExtension at the same slope.
					BasePoints(1) = corridorPoints.Add((CurbPoints(2).Offset + (baseExtension * sloteMulitiplier)), CurbPoints(2).Elevation + (baseExtension * slope), "")
					BasePoints(2) = corridorPoints.Add(BasePoints(1).Offset, (BasePoints(1).Elevation - baseDepth), ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomOutsideBase, ","))
					' Both lower corners are baseDepth below their upper corners, making the base
					' a uniform-depth band.
					BasePoints(3) = corridorPoints.Add(BasePoints(0).Offset, BasePoints(0).Elevation - baseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomInsideBase, ","))

					BaseLinks(0) = corridorLinks.Add(BasePoints(0), BasePoints(1), "")
					BaseLinks(1) = corridorLinks.Add(BasePoints(1), BasePoints(2), "")
					BaseLinks(2) = corridorLinks.Add(BasePoints(2), BasePoints(3), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkDatum, ","))
					BaseLinks(3) = corridorLinks.Add(BasePoints(3), BasePoints(0), "")

				End If

			' Starts at the back. P1 drops by curb.Back instead of the slope-derived height.
			Case 1	 'Bottom  'Back

				'Create/Choose points to build BackCurb
				CurbPoints(0) = corridorPoints.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBack, ","))
				' In this layout the curb height from the slope is not used.
				CurbPoints(1) = corridorPoints.Add((CurbPoints(0).Offset), CurbPoints(0).Elevation - curb.Back, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomInside, ","))
				CurbPoints(2) = corridorPoints.Add((CurbPoints(1).Offset) + (curb.Bottom * sloteMulitiplier), CurbPoints(1).Elevation + (slope * curb.Bottom), ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomOutside, ","))

				'Create/Choose points to build RoadSurface
				'Depending on if Curb is FNT or a gutter, the points are different
				If frontCurbIsGutter = True Then

					CurbPoints(5) = corridorPoints.Add((CurbPoints(0).Offset) + (curb.Lip * sloteMulitiplier), CurbPoints(0).Elevation + (curb.Lip * slope), ElsaNo.FDOTSAUtilities.FormatCodes(codePointFlowLine, ","))
					CurbPoints(4) = corridorPoints.Add(CurbPoints(5).Offset + ((curb.Gutter - curb.Top) * sloteMulitiplier), CurbPoints(5).Elevation + (curb.Face - curb.TopDep), ElsaNo.FDOTSAUtilities.FormatCodes(codePointFace, ","))
					CurbPoints(3) = corridorPoints.Add(CurbPoints(4).Offset + (curb.Top * sloteMulitiplier), CurbPoints(4).Elevation + curb.TopDep, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBack, ","))
				Else
					' Lip sits FntTyp above the outside bottom, and the face and flow line are
					' stepped from the back at P0.
					CurbPoints(3) = corridorPoints.Add((CurbPoints(2).Offset), CurbPoints(2).Elevation + curb.FntTyp, ElsaNo.FDOTSAUtilities.FormatCodes(codePointLip, ","))
					' Face lies one Top width out from the back, TopDep lower.
					CurbPoints(4) = corridorPoints.Add((CurbPoints(0).Offset) + (curb.Top * sloteMulitiplier), CurbPoints(0).Elevation - curb.TopDep, ElsaNo.FDOTSAUtilities.FormatCodes(codePointFace, ","))
					CurbPoints(5) = corridorPoints.Add(CurbPoints(4).Offset + ((curb.Gutter - curb.Top) * sloteMulitiplier), CurbPoints(4).Elevation - (curb.Face - curb.TopDep), ElsaNo.FDOTSAUtilities.FormatCodes(codePointFlowLine, ","))
				End If


				'Create links for CurbLinks
				CurbLinks(0) = corridorLinks.Add(CurbPoints(0), CurbPoints(1), "")
				If baseDepth <> 0 Then
					CurbLinks(1) = corridorLinks.Add(CurbPoints(1), CurbPoints(2), "")
				Else
					CurbLinks(1) = corridorLinks.Add(CurbPoints(1), CurbPoints(2), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkDatum, ","))
				End If
				CurbLinks(2) = corridorLinks.Add(CurbPoints(2), CurbPoints(3), "")
				' Link order P3, P5, P4, P0 walks the top from the lip through the flow line and
				' face back to the start, closing the loop.
				CurbLinks(3) = corridorLinks.Add(CurbPoints(3), CurbPoints(5), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))
				CurbLinks(4) = corridorLinks.Add(CurbPoints(5), CurbPoints(4), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))
				CurbLinks(5) = corridorLinks.Add(CurbPoints(4), CurbPoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))
				'Create base
				'only needed if basedepth <> 0
				If baseDepth <> 0 Then
					' The base hangs from the outside bottom P2 and extends beyond P1 on the
					' inside. It runs opposite to the insertion point 0 base.
					BasePoints(0) = CurbPoints(2)
					' Subtracting baseExtension*slope keeps the extension on the line through P2
					' and P1.
					BasePoints(1) = corridorPoints.Add((CurbPoints(1).Offset - (baseExtension * sloteMulitiplier)), CurbPoints(1).Elevation - (baseExtension * slope), "")
					BasePoints(2) = corridorPoints.Add(BasePoints(1).Offset, (BasePoints(1).Elevation - baseDepth), ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomOutsideBase, ","))
					BasePoints(3) = corridorPoints.Add(BasePoints(0).Offset, BasePoints(0).Elevation - baseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomInsideBase, ","))


					BaseLinks(0) = corridorLinks.Add(BasePoints(0), BasePoints(1), "")
					BaseLinks(1) = corridorLinks.Add(BasePoints(1), BasePoints(2), "")
					BaseLinks(2) = corridorLinks.Add(BasePoints(2), BasePoints(3), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkDatum, ","))
					BaseLinks(3) = corridorLinks.Add(BasePoints(3), BasePoints(0), "")
				End If

		End Select

		'Create shape and add links
		corridorShapes.Add(CurbLinks, ElsaNo.FDOTSAUtilities.FormatCodes(codeShapeCurb, ","))
		' The base shape is added only when its points and links were created under the same
		' baseDepth test.
		If baseDepth <> 0 Then
			corridorShapes.Add(BaseLinks, ElsaNo.FDOTSAUtilities.FormatCodes(codeShapeBase, ","))
		End If
	End Sub

	''' <summary>
	''' Returns the height the front curb needs when a positive lane slope raises the lip end by
	''' slopeAdjLane*lipDeltaX, measured against the face-to-back rise.
	''' </summary>
	Public Function GetFrontCurbHeightFromSlope(ByVal slopeAdjLane As Double, ByVal lipDeltaX As Double, ByVal face As Double, ByVal back As Double) As Double
		Dim answer As Double

		' A zero or negative slope returns -1.0. DrawImplement's FntMin clamp replaces that value.
		If slopeAdjLane <= 0 Then
			Return -1.0 'If zero return error
		End If

		'Calculate total difference in height from Face top to Back Top connected by Adjacent lane
		answer = CDbl(System.Math.Abs(slopeAdjLane * lipDeltaX + face - back))
		Return answer
	End Function

End Class

' Builds a road shoulder cross-section as a Civil 3D corridor subassembly. The section has a top
' surface with a slope breakover, and optional stacked pavement 1, pavement 2, base and subbase
' shapes under the paved part. The corridor engine calls the three Get...Implement overrides to
' register offset targets, inputs and outputs, then calls DrawImplement for each section it
' builds. DrawImplement reads each parameter into an instance field, falling back to a default
' when the read throws, and validates the values. Outside Layout mode it lets offset targets and
' superelevation replace widths and the adjacent lane slope, then validates again. It then picks
' front and back shoulder slopes from a lookup chain, adds the three top points and links, and
' hands them to one of four private builders chosen by insertion point and by whether the paved
' width passes the breakover. Those builders read the same instance fields, so DrawImplement must
' fill them before any builder runs.
Option Strict Off
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports ElsaNo
Imports FDOTSA = ElsaNo


''' <summary>
''' Shoulder subassembly built on SATemplate. The instance fields below carry state from
''' DrawImplement into the private geometry builders during a single draw call.
''' </summary>
Public Class BraviRen

    Inherits SATemplate

    ''' <summary>
    ''' Side value 0 leaves flip at 1, so offsets grow in the positive direction. Only the value 1
    ''' mirrors the geometry.
    ''' </summary>
    Private Const SideDefault As Integer = 0
    ''' <summary>
    ''' Value 0 selects the typical shoulder slope tables. Only the value 1 selects the ramp or
    ''' median tables.
    ''' </summary>
    Private Const MedianShoulderDefault As Integer = 0
    ''' <summary>
    ''' Value 0 makes DrawImplement take the lane-edge branch. Any value other than 1 does the same;
    ''' 1 attaches the section at the outside shoulder edge instead.
    ''' </summary>
    Private Const InsertionPointDefault As Integer = 0
    ''' <summary>
    ''' Fallback used only when reading SubbaseSlopeIndex throws. It differs from the literal 1 that
    ''' GetInputParametersImplement registers as the parameter's default.
    ''' </summary>
    Private Const SubbaseSlopeIndexDefault As Integer = 0
    ''' <summary>
    ''' Adjacent lane cross slope as rise over run, so -0.02 is a 2 percent downward slope. The
    ''' shoulder slope tables compare against this value, and it also supplies the -2 percent back
    ''' slope in several table rows.
    ''' </summary>
    Private Const AdjLaneSlopeDefault As Double = -0.02
    ''' <summary>
    ''' Full shoulder width from the attachment point to the far edge. DrawImplement checks that it
    ''' is at least the paved width and the breakover distance.
    ''' </summary>
    Private Const FullShoulderWidthDefault As Double = 12.00
    ''' <summary>
    ''' Paved portion of the shoulder. A value of 0 skips all pavement, base and subbase shapes and
    ''' puts sod codes on the top links instead.
    ''' </summary>
    Private Const ShoulderPavementWidthDefault As Double = 5.00
    ''' <summary>
    ''' Distance from the insertion point to the slope breakover, measured along offset. The
    ''' validation requires it to lie between 0 and the full shoulder width inclusive.
    ''' </summary>
    Private BreakoverLocationDefault As Double = 6.00
    ''' <summary>
    ''' Layer depths are vertical thicknesses subtracted straight down from each layer's top points.
    ''' A depth of 0 omits that layer's shape.
    ''' </summary>
    Private Const DepthPavement1Default As Double = 0.125
    Private Const DepthPavement2Default As Double = 0.5
    ''' <summary>
    ''' Base depth default used only when the parameters are registered. DrawImplement falls back to
    ''' 0.0 rather than this value when reading DepthBase throws.
    ''' </summary>
    Private Const DepthBaseDefault As Double = 0.667
    Private Const DepthSubBaseDefault As Double = 0.667
    ''' <summary>
    ''' Inside extension is a horizontal width measured from the inner face of the base. The base is
    ''' only InsideExtensionDepth thick across it before dropping to full depth.
    ''' </summary>
    Private Const InsideExtensionDefault As Double = 0.0
    Private Const InsideExtensionDepthDefault As Double = 0.0
    Private Const OutsideExtensionDefault As Double = 0.0
    ''' <summary>
    ''' Serves as the -6 percent typical slope and as a boundary in the slope tables. It is also the
    ''' initial front slope in the lane-edge branch.
    ''' </summary>
    Private Const BackSlopeDefault As Double = -0.06
    ''' <summary>
    ''' Default point and link codes come from CodesSpecific.Codes. DrawImplement appends each
    ''' default after the user's value, so the default code is carried even when the user supplies
    ''' another code.
    ''' </summary>
    Private PointCodeEdgeOfPavedShoulderDefault As String = CodesSpecific.Codes.EPS.Code
    Private PointCodeEdgeOfUnpavedShoulderDefault As String = CodesSpecific.Codes.ESUnpaved.Code
    ''' <summary>
    ''' These empty point and link codes are passed straight to FormatCodes for the pavement, base
    ''' and subbase layers. They have no user parameter that can override them.
    ''' </summary>
    Private PointCodePave1Default As String = ""
    Private PointCodePave2Default As String = ""
    Private PointCodeBaseDefault As String = ""
    Private PointCodeSubbaseDefault As String = ""
    Private LinkCodeTopDefault As String = CodesSpecific.Codes.Top.Code
    Private LinkCodeSodDefault As String = CodesSpecific.Codes.Sod.Code
    Private LinkCodeDatumDefault As String = CodesSpecific.Codes.Datum.Code
    Private LinkCodePave1Default As String = ""
    Private LinkCodePave2Default As String = ""
    Private LinkCodeBaseDefault As String = ""
    Private LinkCodeSubbaseDefault As String = ""
    ''' <summary>
    ''' Shape code defaults for the four material layers. Each is also attached to the top link of
    ''' its layer.
    ''' </summary>
    Private ShapeCodePave1Default As String = CodesSpecific.Codes.Pave1.Code
    Private ShapeCodePave2Default As String = CodesSpecific.Codes.Pave2.Code
    Private ShapeCodeBaseDefault As String = CodesSpecific.Codes.Base.Code
    Private ShapeCodeSubBaseDefault As String = CodesSpecific.Codes.SubBase.Code
    ''' <summary>
    ''' Registered default for SuperelevationType. Any nonzero value makes DrawImplement ask
    ''' GetSuperElevation for the adjacent lane slope outside Layout mode; 0 keeps the AdjLaneSlope
    ''' input.
    ''' </summary>
    Private SuperelevationTypeDefault As Integer = 12

    ' Output variables 
    Private flip As Integer, Side As Integer, medianShoulder As Integer, InsertionPoint As Integer
    ''' <summary>
    ''' SubbaseSlopeIndex 0 drops the subbase bottom parallel to the base bottom. Any other value
    ''' slopes it by AdjLaneSlope, but only in the lane-edge builder with the paved width at or
    ''' inside the breakover.
    ''' </summary>
    Private SubbaseSlopeIndex As Integer
    Private ShoulderPavementWidth As Double, BreakoverLocation As Double
    ''' <summary>
    ''' frontShoulderSlope applies between the lane side and the breakover, and backShoulderSlope
    ''' between the breakover and the outer edge. Both are set in DrawImplement before any point is
    ''' built.
    ''' </summary>
    Private vDepthPavement1 As Double, vDepthPavement2 As Double, frontShoulderSlope As Double, backShoulderSlope As Double
    Private typicalSlope As Double
    Private vDepthBase As Double, vDepthSubbase As Double, vInsideExtension As Double, vOutsideExtension As Double
    Private vInsideExtensionDepth As Double
    Private AdjLaneSlope As Double, FullShoulderWidth As Double
    ''' <summary>
    ''' These code strings hold the user code and the default code joined by a comma, as built in
    ''' DrawImplement.
    ''' </summary>
    Private vPointCodeEdgeOfPavedShoulder As String, vPointCodeEdgeOfUnpavedShoulder As String
    Private vLinkCodeTop As String, vLinkCodeSod As String, vLinkCodeDatum As String
    Private vShapeCodePave1 As String
    Private vShapeCodePave2 As String
    Private vShapeCodeBase As String
    Private vShapeCodeSubBase As String

    ''' <summary>
    ''' Implements the logical names for the ParamOffsetTarget that will
    ''' be added to the subassembly
    ''' </summary>
    ''' <param name="corridorState">The state object for the subassembly that will be marshalled by the Corridor Modeling Engine (CME)</param>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        ' Runs the base implementation before registering this subassembly's targets, so entries
        ' from the template stay in the collection.
        MyBase.GetLogicalNamesImplement(corridorState)
        Dim paramLongCol As ParamLongCollection = corridorState.ParamsLong
        Dim paramLong As ParamLong
        ' Each of these three offset targets, when assigned and resolvable at a station, replaces
        ' the matching width parameter in DrawImplement. The replacement is the absolute offset
        ' distance from the subassembly origin to the target.
        paramLong = paramLongCol.Add("ShoulderOutsideEdgeTarget", ParamLogicalNameType.OffsetTarget)
        paramLong.DisplayName = "Shoulder Edge Target"
        paramLong = paramLongCol.Add("ShoulderPavementTarget", ParamLogicalNameType.OffsetTarget)
        paramLong.DisplayName = "Shoulder Pavement Target"
        paramLong = paramLongCol.Add("ShoulderBreakoverTarget", ParamLogicalNameType.OffsetTarget)
        paramLong.DisplayName = "Shoulder Breakover Target"
    End Sub

    ''' <summary>
    ''' Implements the input parameters for the subassembly that will be
    ''' marshalled by the Corridor Modeling Engine (CME)
    ''' </summary>
    ''' <param name="corridorState">The state object for the subassembly that will be marshalled by the Corridor Modeling Engine (CME)</param>
    ''' <remarks>Do not alter the function signature below. Store any input parameters specific to this subassembly in the corridorState</remarks>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        ' Base template parameters are registered first. The names added below must match the
        ' strings DrawImplement reads, or those reads throw and fall back to defaults.
        MyBase.GetInputParametersImplement(corridorState)
        Dim paramLongCol As ParamLongCollection = corridorState.ParamsLong
        paramLongCol.Add("Side", SideDefault)
        paramLongCol.Add("MedianShoulder", MedianShoulderDefault)
        paramLongCol.Add("InsertionPoint", InsertionPointDefault)
        ' Registered with default 12. DrawImplement only tests this value for zero versus nonzero
        ' before passing it to GetSuperElevation.
        paramLongCol.Add("SuperelevationType", SuperelevationTypeDefault)
        ' Registers a literal default of 1, so new instances slope the subbase bottom by default.
        ' A failed read in DrawImplement uses SubbaseSlopeIndexDefault (0) instead.
        paramLongCol.Add("SubbaseSlopeIndex", 1)
        Dim paramDblCol As ParamDoubleCollection = corridorState.ParamsDouble
        paramDblCol.Add("AdjLaneSlope", AdjLaneSlopeDefault)
        paramDblCol.Add("FullShoulderWidth", FullShoulderWidthDefault)
        paramDblCol.Add("ShoulderPavementWidth", ShoulderPavementWidthDefault)
        paramDblCol.Add("BreakoverLocation", BreakoverLocationDefault)
        paramDblCol.Add("DepthPavement1", DepthPavement1Default)
        paramDblCol.Add("DepthPavement2", DepthPavement2Default)
        paramDblCol.Add("DepthBase", DepthBaseDefault)
        paramDblCol.Add("DepthSubBase", DepthSubBaseDefault)
        paramDblCol.Add("InsideExtension", InsideExtensionDefault)
        paramDblCol.Add("InsideExtensionDepth", InsideExtensionDepthDefault)
        paramDblCol.Add("OutsideExtension", OutsideExtensionDefault)
        Dim paramStrCol As ParamStringCollection = corridorState.ParamsString
        ' String code parameters start from the CodesSpecific defaults. At draw time each user
        ' value gets its default appended after a comma.
        paramStrCol.Add("PointCodeEdgeOfPavedShoulder", PointCodeEdgeOfPavedShoulderDefault)
        paramStrCol.Add("PointCodeEdgeOfUnpavedShoulder", PointCodeEdgeOfUnpavedShoulderDefault)
        paramStrCol.Add("LinkCodeTop", LinkCodeTopDefault)
        paramStrCol.Add("LinkCodeSod", LinkCodeSodDefault)
        paramStrCol.Add("LinkCodeDatum", LinkCodeDatumDefault)
        paramStrCol.Add("ShapeCodePavement1", ShapeCodePave1Default)
        paramStrCol.Add("ShapeCodePavement2", ShapeCodePave2Default)
        paramStrCol.Add("ShapeCodeBase", ShapeCodeBaseDefault)
        paramStrCol.Add("ShapeCodeSubBase", ShapeCodeSubBaseDefault)
    End Sub

    ''' <summary>
    ''' Implements the output parameters for the subassembly that will be
    ''' marshalled by the Corridor Modeling Engine (CME)
    ''' </summary>
    ''' <param name="corridorState">The state object for the subassembly that will be marshalled by the Corridor Modeling Engine (CME)</param>
    ''' <remarks>Do not alter the function signature below. Store any output parameters specific to this subassembly in the corridorState</remarks>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        Dim paramDblCol As ParamDoubleCollection = corridorState.ParamsDouble
        Dim param As IParam
        ' Declares the four values DrawImplement writes back at the end as Output access
        ' parameters, under the same names used for the inputs.
        param = paramDblCol.Add("AdjLaneSlope", AdjLaneSlopeDefault)
        param.DisplayName = "Adjacent Lane Slope"
        param.Access = ParamAccessType.Output
        param = paramDblCol.Add("DepthPavement1", DepthPavement1Default)
        param.DisplayName = "Pavement1 Depth"
        param.Access = ParamAccessType.Output
        param = paramDblCol.Add("DepthPavement2", DepthPavement2Default)
        param.DisplayName = "Pavement2 Depth"
        param.Access = ParamAccessType.Output
        param = paramDblCol.Add("DepthBase", DepthBaseDefault)
        param.DisplayName = "Base Depth"
        param.Access = ParamAccessType.Output
    End Sub

    ''' <summary>
    ''' Implements how to draw the subassembly that will be marshalled by
    ''' the Corridor Modeling Engine (CME)
    ''' </summary>
    ''' <param name="corridorState">The state object for the subassembly that will be marshalled by the Corridor Modeling Engine (CME)</param>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        ' Access parameters collection
        Dim paramOffsetTargetCol As ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        ' The collections are read once here. Every later point, link and shape is added through
        ' them, in the order the geometry is built.
        Dim paramElevTargetCol As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim corridorPoints As PointCollection = corridorState.Points
        Dim corridorLinks As LinkCollection = corridorState.Links
        Dim corridorShapes As ShapeCollection = corridorState.Shapes
        Dim paramLongCol As ParamLongCollection = corridorState.ParamsLong
        Dim paramDblCol As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramStrCol As ParamStringCollection = corridorState.ParamsString
        ' Process input parameters
        ''''''''''''''''''''''''''
        Try
            ' Each parameter read is wrapped in its own Try, so a missing or unconvertible value
            ' falls back to its default. One bad parameter does not stop the others from being
            ' read.
            Side = CInt(paramLongCol.Value("Side"))
        Catch ex As Exception
            Side = SideDefault
        End Try
        Try
            medianShoulder = CInt(paramLongCol.Value("MedianShoulder"))
        Catch ex As Exception
            medianShoulder = MedianShoulderDefault
        End Try
        Try
            InsertionPoint = CInt(paramLongCol.Value("InsertionPoint"))
        Catch ex As Exception
            InsertionPoint = InsertionPointDefault
        End Try
        Try
            SubbaseSlopeIndex = CInt(paramLongCol.Value("SubbaseSlopeIndex"))
        Catch ex As Exception
            SubbaseSlopeIndex = SubbaseSlopeIndexDefault
        End Try
        ' Sets the variable that will change the position of the offsets and slopes based on the 'side' variable selected in the CTD.
        If Side = 1 Then
            ' A flip of -1 negates every horizontal step below, mirroring the section about the
            ' insertion point. Elevations are never multiplied by flip, so slopes keep their sign
            ' on both sides.
            flip = -1
        Else
            flip = 1
        End If

        Try
            AdjLaneSlope = paramDblCol.Value("AdjLaneSlope")
        Catch ex As Exception
            AdjLaneSlope = AdjLaneSlopeDefault
        End Try
        Try
            FullShoulderWidth = paramDblCol.Value("FullShoulderWidth")
        Catch ex As Exception
            FullShoulderWidth = FullShoulderWidthDefault
        End Try
        Try
            ShoulderPavementWidth = paramDblCol.Value("ShoulderPavementWidth")
        Catch ex As Exception
            ShoulderPavementWidth = ShoulderPavementWidthDefault
        End Try
        Try
            BreakoverLocation = paramDblCol.Value("BreakoverLocation")
        Catch ex As Exception
            BreakoverLocation = BreakoverLocationDefault
        End Try
        Try
            vDepthPavement1 = paramDblCol.Value("DepthPavement1")
        Catch ex As Exception
            vDepthPavement1 = DepthPavement1Default
        End Try
        Try
            vDepthPavement2 = paramDblCol.Value("DepthPavement2")
        Catch ex As Exception
            vDepthPavement2 = DepthPavement2Default
        End Try
        Try
            vDepthBase = paramDblCol.Value("DepthBase")
        Catch ex As Exception
            ' Falls back to 0.0, not DepthBaseDefault, so a failed read draws no base. With a
            ' positive subbase depth, the subbase check below then rejects the section.
            vDepthBase = 0.0
        End Try
        Try
            vDepthSubbase = paramDblCol.Value("DepthSubBase")
        Catch ex As Exception
            vDepthSubbase = 0.0
        End Try
        Try
            vInsideExtension = paramDblCol.Value("InsideExtension")
        Catch ex As Exception
            vInsideExtension = InsideExtensionDefault
        End Try
        Try
            vInsideExtensionDepth = paramDblCol.Value("InsideExtensionDepth")
        Catch ex As Exception
            vInsideExtensionDepth = InsideExtensionDepthDefault
        End Try
        Try
            vOutsideExtension = paramDblCol.Value("OutsideExtension")
        Catch ex As Exception
            vOutsideExtension = OutsideExtensionDefault
        End Try
        Try
            ' The user code and the default code are joined with a comma and later passed to
            ' FormatCodes with "," as the separator. If the read throws, only the default code is
            ' kept.
            vPointCodeEdgeOfPavedShoulder = paramStrCol.Value("PointCodeEdgeOfPavedShoulder") + "," + PointCodeEdgeOfPavedShoulderDefault
        Catch ex As Exception
            vPointCodeEdgeOfPavedShoulder = PointCodeEdgeOfPavedShoulderDefault
        End Try
        Try
            vPointCodeEdgeOfUnpavedShoulder = paramStrCol.Value("PointCodeEdgeOfUnpavedShoulder") + "," + PointCodeEdgeOfUnpavedShoulderDefault
        Catch ex As Exception
            vPointCodeEdgeOfUnpavedShoulder = PointCodeEdgeOfUnpavedShoulderDefault
        End Try
        Try
            vLinkCodeTop = paramStrCol.Value("LinkCodeTop") + "," + LinkCodeTopDefault
        Catch ex As Exception
            vLinkCodeTop = LinkCodeTopDefault
        End Try
        Try
            vLinkCodeSod = paramStrCol.Value("LinkCodeSod") + "," + LinkCodeSodDefault
        Catch ex As Exception
            vLinkCodeSod = LinkCodeSodDefault
        End Try
        Try
            vLinkCodeDatum = paramStrCol.Value("LinkCodeDatum") + "," + LinkCodeDatumDefault
        Catch ex As Exception
            vLinkCodeDatum = LinkCodeDatumDefault
        End Try
        Try
            vShapeCodePave1 = paramStrCol.Value("ShapeCodePavement1") + "," + ShapeCodePave1Default
        Catch ex As Exception
            vShapeCodePave1 = ShapeCodePave1Default
        End Try
        Try
            vShapeCodePave2 = paramStrCol.Value("ShapeCodePavement2") + "," + ShapeCodePave2Default
        Catch ex As Exception
            vShapeCodePave2 = ShapeCodePave2Default
        End Try
        Try
            vShapeCodeBase = paramStrCol.Value("ShapeCodeBase") + "," + ShapeCodeBaseDefault
        Catch ex As Exception
            vShapeCodeBase = ShapeCodeBaseDefault
        End Try
        Try
            vShapeCodeSubBase = paramStrCol.Value("ShapeCodeSubBase") + "," + ShapeCodeSubBaseDefault
        Catch ex As Exception
            vShapeCodeSubBase = ShapeCodeSubBaseDefault
        End Try
        ' Local rather than a field, because only the superelevation lookup in this method uses
        ' it.
        Dim SuperelevationType As Integer
        Try
            SuperelevationType = CInt(paramLongCol.Value("SuperelevationType"))
        Catch ex As Exception
            SuperelevationType = SuperelevationTypeDefault
        End Try

        ' Process input parameters
        If vDepthPavement1 < 0.0 Then
            ' Each failed check records a subassembly error and leaves the method. No points,
            ' links or shapes are added and the output parameters are not written.
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Pavement1 depth must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If vDepthPavement2 < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Pavement2 depth must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If vDepthBase < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Base depth must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If FullShoulderWidth < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Full shoulder width must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If ShoulderPavementWidth < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Paved shoulder width must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        ' Equal full and paved widths pass. Then no sod strip is drawn past the pavement in the
        ' builders.
        If FullShoulderWidth < ShoulderPavementWidth Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Paved shoulder width must be less than full shoulder width", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        ' The breakover may sit exactly at 0 or at the full width, leaving one of the two top
        ' segments zero-length.
        If BreakoverLocation < 0.0 Or BreakoverLocation > FullShoulderWidth Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Shoulder breakover location must be => 0 and less than the full shoulder width", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        ' The extension checks apply only when a base layer will be drawn, because only the base
        ' builders use the extensions.
        If vDepthBase > 0.0 And vInsideExtension < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Inside base extension must be => 0", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If vDepthBase > 0.0 And vOutsideExtension < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Outside base extension must be => 0", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        ' Keeps the inside step of the base within the paved width. The base top spans the paved
        ' width plus the outside extension.
        If vDepthBase > 0.0 And vInsideExtension > ShoulderPavementWidth Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Inside base extension must be < Paved shoulder width", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        ' A subbase is drawn only inside the base branches of the builders. A positive subbase
        ' depth with no base would otherwise be silently dropped, so it is rejected here.
        If vDepthBase = 0.0 AndAlso vDepthSubbase > 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Subbase requires existance of base material (base depth > 0)", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        ' The database's TransactionManager is used only to open the alignment for the
        ' superelevation lookup.
        Dim currentDb As Database = HostApplicationServices.WorkingDatabase
        Dim tm As TransactionManager = currentDb.TransactionManager
        ' In Layout mode there is no alignment station to evaluate. Targets and superelevation are
        ' skipped, and the section uses the parameter values as given.
        If corridorState.Mode <> CorridorMode.Layout Then
            Dim alnID As ObjectId
            Dim curPoint As New PointInMem
            ' Fills alnID and curPoint with the alignment and the subassembly origin at the
            ' current station. curPoint.Offset is the base that each target distance below is
            ' measured from.
            FDOTSA.FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, alnID, curPoint)

            Dim CurAlign As Alignment = CType(tm.GetObject(alnID, OpenMode.ForRead, False), Alignment)
            Dim AdjStation As Double, AdjOffset As Double, AdjElevation As Double
            Dim ShoulderOutsideEdge As WidthOffsetTarget = Nothing
            Dim ShoulderPavementEdge As WidthOffsetTarget = Nothing
            Dim ShoulderBreakoverTarget As WidthOffsetTarget = Nothing
            Try
                ' Example: the origin is at offset 24.0 and the target resolves to offset 36.0 at
                ' this station, so FullShoulderWidth becomes |36 - 24| = 12. If the call returns
                ' False or throws, the parameter value stays.
                ShoulderOutsideEdge = paramOffsetTargetCol.Value("ShoulderOutsideEdgeTarget")
                If ShoulderOutsideEdge IsNot Nothing Then
                    ' Side is passed so the helper can resolve the target on the same side as the
                    ' drawn geometry. AdjOffset, AdjStation and AdjElevation are filled by
                    ' reference.
                    If FDOTSA.FDOTSAUtilities.CalcAlignmentOffsetToThisAlignment(alnID, curPoint.Station, ShoulderOutsideEdge, Side, AdjOffset, AdjStation, AdjElevation) Then
                        FullShoulderWidth = Math.Abs(AdjOffset - curPoint.Offset)
                    End If
                End If
            Catch ex As Exception

            End Try
            Try
                ' Same resolution as the outside edge target, but it replaces the paved width. The
                ' new value must still pass the width checks repeated below.
                ShoulderPavementEdge = paramOffsetTargetCol.Value("ShoulderPavementTarget")
                If ShoulderPavementEdge IsNot Nothing Then
                    If FDOTSA.FDOTSAUtilities.CalcAlignmentOffsetToThisAlignment(alnID, curPoint.Station, ShoulderPavementEdge, Side, AdjOffset, AdjStation, AdjElevation) Then
                        ShoulderPavementWidth = Math.Abs(AdjOffset - curPoint.Offset)
                    End If
                End If
            Catch ex As Exception

            End Try
            Try
                ' Replaces the breakover distance. A target beyond the resolved full width fails
                ' the repeated range check and stops the draw.
                ShoulderBreakoverTarget = paramOffsetTargetCol.Value("ShoulderBreakoverTarget")
                If ShoulderBreakoverTarget IsNot Nothing Then
                    If FDOTSA.FDOTSAUtilities.CalcAlignmentOffsetToThisAlignment(alnID, curPoint.Station, ShoulderBreakoverTarget, Side, AdjOffset, AdjStation, AdjElevation) Then
                        BreakoverLocation = Math.Abs(AdjOffset - curPoint.Offset)
                    End If
                End If
            Catch ex As Exception

            End Try

            ' With a nonzero type, the adjacent lane slope comes from the alignment's
            ' superelevation on this side. If the lookup throws, the input or default slope is
            ' kept.
            If SuperelevationType <> 0 Then
                Try

                    AdjLaneSlope = FDOTSA.FDOTSAUtilities.GetSuperElevation(corridorState, CurAlign, Side, SuperelevationType)
                Catch ex As Exception

                End Try
            End If

        End If

        ' The checks run again because the targets above may have replaced FullShoulderWidth,
        ' ShoulderPavementWidth and BreakoverLocation with values that break the earlier rules.
        If vDepthPavement1 < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Pavement1 depth must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If vDepthPavement2 < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Pavement2 depth must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If vDepthBase < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Base depth must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If FullShoulderWidth < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Full shoulder width must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If ShoulderPavementWidth < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Paved shoulder width must be => zero", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If FullShoulderWidth < ShoulderPavementWidth Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Paved shoulder width must be less than full shoulder width", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If BreakoverLocation < 0.0 Or BreakoverLocation > FullShoulderWidth Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Shoulder breakover location must be => 0 and less than the full shoulder width", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If vDepthBase > 0.0 And vInsideExtension < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Inside base extension must be => 0", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If vDepthBase > 0.0 And vOutsideExtension < 0.0 Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Outside base extension must be => 0", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        If vDepthBase > 0.0 And vInsideExtension > ShoulderPavementWidth Then
            FDOTSA.FDOTSAUtilities.RecordError(corridorState, CorridorError.SubassemblyError, "Inside base extension must be < Paved shoulder width", corridorState.CurrentSubassemblyName)
            Exit Sub
        End If

        ' Define 2D geometry
        ''''''''''''''''''''''
        If InsertionPoint <> 1 Then 'insertion point selected as lane edge

            'Automatic slope transition configuration between front and back of shoulder.  The values could be changed to meet project
            '         specific needs.   
            Me.frontShoulderSlope = Me.BackSlopeDefault
            ' Starting slopes for the lane-edge branch. For any finite AdjLaneSlope, one row of
            ' the chain below replaces both values.
            Me.backShoulderSlope = 0
            typicalSlope = BackSlopeDefault

            ' Typical shoulder table, checked top to bottom. The rows together cover every finite
            ' slope, and each row sets both the front and back slopes.
            If medianShoulder <> 1 Then  'Typical design:  Adjacent lane slope is positive 

                typicalSlope = BackSlopeDefault
                ' At 10 percent or more, the shoulder rises 3 percent toward the breakover and
                ' falls 3 percent beyond it.
                If AdjLaneSlope >= 0.1 Then 'full superelevation
                    Me.frontShoulderSlope = 3.0 / 100
                    Me.backShoulderSlope = -3.0 / 100
                ElseIf AdjLaneSlope > 0.09 AndAlso AdjLaneSlope < 0.1 Then
                    ' Example: AdjLaneSlope 0.095 gives a front slope of 0.025 and a back slope of
                    ' -0.025. This row ramps the rollover between the 0.1 row and the 0.06 to 0.09
                    ' row.
                    Me.frontShoulderSlope = AdjLaneSlope - 0.07
                    Me.backShoulderSlope = Me.frontShoulderSlope * -1
                ElseIf AdjLaneSlope <= 0.09 AndAlso AdjLaneSlope >= 0.06 Then
                    ' From 6 through 9 percent inclusive, the front slope is +2 percent and the
                    ' back slope is the -2 percent default lane slope.
                    Me.frontShoulderSlope = 0.02
                    Me.backShoulderSlope = Me.AdjLaneSlopeDefault
                ElseIf AdjLaneSlope < 0.06 AndAlso AdjLaneSlope >= 0.02 Then
                    ' Example: AdjLaneSlope 0.04 gives -0.03 for both segments, so the breakover
                    ' has no grade change and a single top link is added.
                    Me.frontShoulderSlope = AdjLaneSlope - 0.07
                    Me.backShoulderSlope = Me.frontShoulderSlope 'shoulder slope same as adj lane slope
                ElseIf AdjLaneSlope < 0.02 AndAlso AdjLaneSlope > -0.07 Then 'typical slope is -0.06
                    ' Between -7 and +2 percent (exclusive), both segments take the -6 percent
                    ' typical slope.
                    Me.frontShoulderSlope = typicalSlope
                    Me.backShoulderSlope = frontShoulderSlope
                ElseIf AdjLaneSlope <= -0.07 Then
                    ' At -7 percent or steeper, the shoulder follows the adjacent lane slope on
                    ' both segments.
                    Me.frontShoulderSlope = AdjLaneSlope
                    Me.backShoulderSlope = Me.frontShoulderSlope  'shoulder slope same as adj lane slope
                End If
            Else 'Ramp design: Adjacent lane slope is negative
                ' Ramp and median table: the typical slope is -5 percent. Its row boundaries sit
                ' at 0.03 and -0.06 instead of 0.02 and -0.07.
                typicalSlope = -0.05
                If AdjLaneSlope >= 0.1 Then 'full superelevation
                    Me.frontShoulderSlope = 3.0 / 100
                    Me.backShoulderSlope = -3.0 / 100
                ElseIf AdjLaneSlope > 0.09 AndAlso AdjLaneSlope < 0.1 Then
                    ' Same rollover ramp as the typical table. For example, 0.092 gives a front
                    ' slope of 0.022 and a back slope of -0.022.
                    Me.frontShoulderSlope = AdjLaneSlope - 0.07
                    Me.backShoulderSlope = Me.frontShoulderSlope * -1
                ElseIf AdjLaneSlope <= 0.09 AndAlso AdjLaneSlope >= 0.06 Then
                    Me.frontShoulderSlope = 0.02
                    Me.backShoulderSlope = Me.AdjLaneSlopeDefault
                ElseIf AdjLaneSlope < 0.06 AndAlso AdjLaneSlope >= 0.03 Then
                    ' Example: AdjLaneSlope 0.05 gives -0.02 on both segments.
                    Me.frontShoulderSlope = AdjLaneSlope - 0.07
                    Me.backShoulderSlope = Me.frontShoulderSlope  'shoulder slope same as adj lane slope
                ElseIf AdjLaneSlope < 0.03 AndAlso AdjLaneSlope > BackSlopeDefault Then '-.06
                    ' Between -6 and +3 percent (exclusive), both segments take the -5 percent
                    ' ramp typical slope.
                    Me.frontShoulderSlope = typicalSlope
                    Me.backShoulderSlope = Me.frontShoulderSlope
                ElseIf AdjLaneSlope <= -0.06 Then
                    ' At -6 percent or steeper, the shoulder matches the adjacent lane slope.
                    Me.frontShoulderSlope = AdjLaneSlope
                    Me.backShoulderSlope = Me.frontShoulderSlope  'shoulder slope same as adj lane slope
                End If
            End If

            ' Index 0 is the lane edge at (0,0), index 1 the breakover and index 2 the outer edge.
            ' Only the outer edge carries a point code. Example with defaults (12 wide, breakover
            ' 6, AdjLaneSlope -0.02, so both slopes are -0.06): breakover (6, -0.36), outer edge
            ' (12, -0.72).
            Dim topPoint(2) As Point
            Dim topLink(1) As Link

            'Create initial points, find slopes

            'lane break
            topPoint(0) = corridorPoints.Add(0.0, 0.0, FDOTSA.FDOTSAUtilities.FormatCodes("", ","))
            'shoulder breakover point
            topPoint(1) = corridorPoints.Add(topPoint(0).Offset + (Me.BreakoverLocation * Me.flip), topPoint(0).Elevation + (Me.BreakoverLocation * Me.frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes("", ","))
            'outside shoulder edge
            topPoint(2) = corridorPoints.Add(topPoint(1).Offset + ((FullShoulderWidth - BreakoverLocation) * flip), topPoint(1).Elevation + ((FullShoulderWidth - BreakoverLocation) * Me.backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfUnpavedShoulder, ","))

            ' CodeTop starts as the top link code. It is cleared when the whole top is one
            ' straight line, so the top code sits on the single lane-edge-to-outer-edge link
            ' instead of on the two segments.
            Dim CodeTop As String = vLinkCodeTop
            'Search to see if top links are formed thru the ShoulderBreakover point; True means that the slopes remain constant
            If frontShoulderSlope = backShoulderSlope Then
                ' Exact equality of two doubles decides this. Any table row that assigns the same
                ' value to both slopes makes them equal here.
                Dim link2 As Link = corridorLinks.Add(topPoint(0), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeTop, ","))
                CodeTop = ""
            End If

            ' if statement to create link with code top and sod or just sod
            If ShoulderPavementWidth = 0 Then
                ' With no paved width, the whole top surface is sod: both segments carry the sod
                ' code, and the pavement builders are not called.
                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(CodeTop + "," + vLinkCodeSod, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(CodeTop + "," + vLinkCodeSod, ","))
            Else
                ' The segments keep only CodeTop here. The builder adds separate sod links for the
                ' unpaved part and separate pavement links for the paved part.
                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(CodeTop, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(CodeTop, ","))


                ' Picks the builder by comparing paved width to breakover distance. The builder
                ' reads all widths, depths and slopes from the fields set above.
                InsertionByLaneEdge(topPoint, corridorPoints, corridorLinks, corridorShapes)
            End If
        Else
            ' Define 2D geometry - backslope
            '    '''''''''''''''''''''''
            '            Automatic slope transition configuration between front and back of shoulder.  The values could be changed to meet project
            '            specific needs.

            '           Note that the front of the shoulder fronts Adjacent Lane

            Me.frontShoulderSlope = 0.06
            ' Starting slopes for outside-edge insertion, where the front segment faces the
            ' adjacent lane. For any finite AdjLaneSlope, one row of the chain below replaces both
            ' values.
            Me.backShoulderSlope = 0
            typicalSlope = 0.06


            ' Outside-edge typical table, checked top to bottom. Slopes in the 0.09 to 0.1 band
            ' reach the second row before the final catch-all for slopes above 6 percent.
            If medianShoulder <> 1 Then
                'Backslope between top of cut and sod    
                'Sets up the slope and grade that OutSideShldFrontSlope and OutSideShldBackSlope will initially start out as before 
                '         transition kick in.

                If AdjLaneSlope <= -0.1 Then 'full superelevation (if adjacent lane slope less than -10%, set front shoulder slope to 3%
                    ' At -10 percent or steeper, the front slope is -3 percent and the back slope
                    ' is +3 percent, the mirror of the lane-edge full superelevation row.
                    Me.frontShoulderSlope = -3.0 / 100
                    Me.backShoulderSlope = 3.0 / 100
                ElseIf AdjLaneSlope > 0.09 AndAlso AdjLaneSlope < 0.1 Then
                    ' Example: AdjLaneSlope 0.095 gives a front slope of 0.025 and a back slope of
                    ' -0.025. Exactly 0.1 skips this row and reaches the last row, where both
                    ' slopes become 0.1.
                    Me.frontShoulderSlope = AdjLaneSlope + -0.07
                    Me.backShoulderSlope = Me.frontShoulderSlope * -1
                ElseIf AdjLaneSlope > -0.1 AndAlso AdjLaneSlope <= -0.09 Then
                    ' Example: AdjLaneSlope -0.095 gives a front slope of -0.025 and a back slope
                    ' of 0.025, ramping toward the -10 percent row.
                    Me.frontShoulderSlope = AdjLaneSlope + 0.07
                    Me.backShoulderSlope = Me.frontShoulderSlope * -1
                ElseIf AdjLaneSlope > -0.09 AndAlso AdjLaneSlope <= BackSlopeDefault Then ' adjacent lane slope is between -9% and -6%
                    ' Above -9 and down to -6 percent inclusive, the front slope is -2 percent and
                    ' the back slope is +2 percent.
                    Me.frontShoulderSlope = Me.AdjLaneSlopeDefault  'front shoulder slope set to -2%, back shoulder slope set to 2%
                    Me.backShoulderSlope = 0.02
                ElseIf AdjLaneSlope > BackSlopeDefault AndAlso AdjLaneSlope <= -0.05 Then 'adjacent lane slope between -5% and -6%, set slope to 2%
                    '            'lane slopes of -4, -3 and -2 are hard coded below
                    Me.frontShoulderSlope = 0.02
                    ' Above -6 and down to -5 percent inclusive: +2 percent on both segments.
                    Me.backShoulderSlope = 0.02
                ElseIf AdjLaneSlope > -0.05 AndAlso AdjLaneSlope <= -0.04 Then 'adjacent lane slope between -4% and -5%, set slope to 3%
                    Me.frontShoulderSlope = 0.03
                    ' Each 1 percent band of lane slope from -5 to -2 percent raises the shoulder
                    ' slope by one step. This band gives +3 percent.
                    Me.backShoulderSlope = 0.03
                ElseIf AdjLaneSlope > -0.04 AndAlso AdjLaneSlope <= -0.03 Then 'adjacent lane slope between -3% and -4%, set slope to 4%
                    Me.frontShoulderSlope = 0.04
                    ' Above -4 and down to -3 percent inclusive: +4 percent.
                    Me.backShoulderSlope = 0.04
                ElseIf AdjLaneSlope > -0.03 AndAlso AdjLaneSlope <= AdjLaneSlopeDefault Then 'adjacent lane slope between -2% and -3%, set slope to 5%
                    Me.frontShoulderSlope = 0.05
                    ' Above -3 and down to -2 percent inclusive: +5 percent. With the default
                    ' AdjLaneSlope of -0.02, this row applies.
                    Me.backShoulderSlope = 0.05
                ElseIf AdjLaneSlope > AdjLaneSlopeDefault AndAlso AdjLaneSlope <= 0.06 Then
                    'typical slope is +6% =.06
                    Me.frontShoulderSlope = typicalSlope
                    ' Above -2 and up to +6 percent: both segments take the +6 percent typical
                    ' slope.
                    Me.backShoulderSlope = typicalSlope
                ElseIf AdjLaneSlope > 0.06 Then
                    ' Above 6 percent (other than the 0.09 to 0.1 band caught earlier), the
                    ' shoulder follows the adjacent lane slope.
                    Me.frontShoulderSlope = AdjLaneSlope
                    Me.backShoulderSlope = Me.frontShoulderSlope
                End If

            Else   'Backslopes for ramp/median shoulder
                '            'Automatic slope transition configuration between front and back of shoulder.  The values could be changed 
                '            'to meet project specific needs as long as shoulder breakover is constant.  In this case the breakover is at 3%
                '            'Note these slopes flip because adjacent lane slope is negative.
                typicalSlope = -0.05

                ' The ramp/median table for outside-edge insertion uses the same rows and values
                ' as the ramp/median lane-edge table.
                If AdjLaneSlope >= 0.1 Then 'full superelevation
                    Me.frontShoulderSlope = 3.0 / 100
                    Me.backShoulderSlope = -3.0 / 100
                ElseIf AdjLaneSlope > 0.09 AndAlso AdjLaneSlope < 0.1 Then
                    ' Example: AdjLaneSlope 0.095 gives 0.025 front and -0.025 back.
                    Me.frontShoulderSlope = AdjLaneSlope + -0.07
                    Me.backShoulderSlope = Me.frontShoulderSlope * -1
                ElseIf AdjLaneSlope <= 0.09 AndAlso AdjLaneSlope >= 0.06 Then
                    ' From 6 through 9 percent inclusive: +2 percent front and -2 percent back.
                    Me.frontShoulderSlope = 0.02
                    Me.backShoulderSlope = Me.AdjLaneSlopeDefault
                ElseIf AdjLaneSlope < 0.06 AndAlso AdjLaneSlope >= 0.03 Then

                    ' Example: AdjLaneSlope 0.04 gives -0.03 on both segments.
                    Me.frontShoulderSlope = AdjLaneSlope - 0.07
                    Me.backShoulderSlope = Me.frontShoulderSlope  'shoulder slope same as adj lane slope
                ElseIf AdjLaneSlope < 0.03 AndAlso AdjLaneSlope > -0.06 Then
                    ' Between -6 and +3 percent (exclusive): -5 percent on both segments.
                    Me.frontShoulderSlope = typicalSlope
                    Me.backShoulderSlope = frontShoulderSlope
                ElseIf AdjLaneSlope <= -0.06 Then
                    ' At -6 percent or steeper, both segments follow the adjacent lane slope.
                    Me.frontShoulderSlope = AdjLaneSlope
                    Me.backShoulderSlope = Me.frontShoulderSlope    'shoulder slope same as adj lane slope
                End If

            End If  'End exterior shld backslope/ median shoulder

            ' Here index 0 (0,0) is the outside shoulder edge, index 1 the breakover and index 2
            ' the lane-side edge, with the back slope first. Example with defaults (slopes 0.05):
            ' breakover (6, 0.30), lane side (12, 0.60). None of these points gets a code.
            Dim topPoint(2) As Point
            Dim topLink(1) As Link
            'Create initial points, find slopes
            'lane break
            topPoint(0) = corridorPoints.Add(0.0, 0.0, FDOTSA.FDOTSAUtilities.FormatCodes("", ","))

            '' shoulder breakover 
            topPoint(1) = corridorPoints.Add(topPoint(0).Offset + ((FullShoulderWidth - BreakoverLocation) * flip), topPoint(0).Elevation + ((FullShoulderWidth - BreakoverLocation) * Me.backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes("", ","))

            ' shoulder outside edge

            topPoint(2) = corridorPoints.Add(topPoint(1).Offset + (BreakoverLocation * flip), topPoint(1).Elevation + (BreakoverLocation * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes("", ","))
            'If statement to check if front and back shoulder are equal.  If equal then create top link line between lane break and outside shoulder edge
            Dim CodeTop As String = vLinkCodeTop
            ' Same straight-line test as the lane-edge branch. Equal slopes give one top-coded
            ' link from the outside edge to the lane side.
            If frontShoulderSlope = backShoulderSlope Then
                Dim link2 As Link = corridorLinks.Add(topPoint(0), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeTop, ","))
                CodeTop = ""
            End If

            ' if statement to create link with code top and sod or just sod
            If ShoulderPavementWidth = 0 Then
                ' Zero paved width: both segments get sod plus any remaining top code, and no
                ' layer shapes are built.
                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(CodeTop + "," + vLinkCodeSod, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(CodeTop + "," + vLinkCodeSod, ","))
            Else
                ' Only CodeTop goes on the segments. The builder adds the sod and pavement links
                ' that split the top at the paved edge.
                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(CodeTop, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(CodeTop, ","))

                ' Dispatches to the outside-edge builders by comparing paved width with breakover.
                ' The builders measure the paving from topPoint(2) back toward the outside edge.
                InsertionByOutsideEdge(topPoint, corridorPoints, corridorLinks, corridorShapes)
            End If
        End If

        ' Add output parameters
        '''''''''''''''''''''''''
        paramDblCol.Add("AdjLaneSlope", Me.AdjLaneSlope)
        ' Writes the final values back under the output names. AdjLaneSlope may be the
        ' superelevation value rather than the input; a validation exit above skips these writes.
        paramDblCol.Add("DepthPavement1", vDepthPavement1)
        paramDblCol.Add("DepthPavement2", vDepthPavement2)
        paramDblCol.Add("DepthBase", vDepthBase)

    End Sub


    ''' <summary>
    ''' Routes lane-edge geometry by where the paved edge lands. At or inside the breakover, paving
    ''' lies on the front segment only; beyond it, the paving bends at the breakover.
    ''' </summary>
    Private Sub InsertionByLaneEdge(ByVal topPointArray() As Point, ByRef corridorPoints As PointCollection, ByRef corridorLinks As LinkCollection, ByRef corridorShapes As ShapeCollection)

        'check to see if shoulder pavement width is greater than breakover
        If ShoulderPavementWidth <= BreakoverLocation Then
            ' Paved width equal to the breakover also takes this path. The sod link between the
            ' paved edge and the breakover is then skipped, because the two points coincide.
            InsertByLaneEdgePaveLessThanBreakOver(topPointArray, corridorPoints, corridorLinks, corridorShapes)

        ElseIf ShoulderPavementWidth > BreakoverLocation Then    'stretch shoulder pavement to edge of pavement

            ' Paving reaches past the breakover, so the layer shapes get an extra vertex under the
            ' breakover and follow the back slope beyond it.
            InsertByLaneEdgePaveGreaterThanBreakOver(topPointArray, corridorPoints, corridorLinks, corridorShapes)

        End If

    End Sub

    ''' <summary>
    ''' Builds four-sided layer shapes on the front slope, starting at the lane edge and running
    ''' ShoulderPavementWidth outward. Each layer's top is the previous layer's bottom, and each
    ''' layer's inner face is the vertical through the lane edge.
    ''' </summary>
    Private Sub InsertByLaneEdgePaveLessThanBreakOver(ByVal topPointArray() As Point, ByRef corridorPoints As PointCollection, ByRef corridorLinks As LinkCollection, ByRef corridorShapes As ShapeCollection)
        ' project Pavement 1 condition

        If vDepthPavement1 > 0.0 Then

            ' Sod links are added only when pavement 1 exists and some unpaved width remains. They
            ' run from the paved edge to the breakover and then to the outer edge.
            If ShoulderPavementWidth < FullShoulderWidth Then
                ' Paved edge on the top surface. Example: paved width 5, front slope -0.06 gives
                ' (5, -0.30) with flip 1.
                Dim topPointTemp As Point = corridorPoints.Add(topPointArray(0).Offset + (ShoulderPavementWidth * flip), topPointArray(0).Elevation + (ShoulderPavementWidth * frontShoulderSlope), "")
                ' When the paved edge falls exactly on the breakover, the sod link would have zero
                ' length, so only the outer sod segment is added.
                If BreakoverLocation <> ShoulderPavementWidth Then
                    corridorLinks.Add(topPointTemp, topPointArray(1), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeSod, ","))
                End If
                corridorLinks.Add(topPointArray(1), topPointArray(2), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeSod, ","))
            End If

            ' Corner order 0 top-inner, 1 top-outer, 2 bottom-outer, 3 bottom-inner. The links run
            ' in that order to close the shape.
            Dim topPoint(3) As Point
            Dim topLink(3) As Link

            'shoulder pavement edge
            topPoint(0) = corridorPoints.Add(topPointArray(0).Offset, topPointArray(0).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            'shoulder paved edge
            topPoint(1) = corridorPoints.Add(topPoint(0).Offset + (ShoulderPavementWidth * flip), topPoint(0).Elevation + (ShoulderPavementWidth * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
            'bottom of pavemnt pt
            topPoint(2) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            'shoulder pavement edge
            topPoint(3) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))

            ' The top link carries the pavement 1 shape code in addition to its link code.
            topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default + "," + vShapeCodePave1, ","))
            topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))

            ' The bottom of pavement 1 is the datum only when no pavement 2 and no base lie under
            ' it. Otherwise it carries the pavement code and the lower layer supplies the datum.
            If vDepthPavement2 = 0.0 And vDepthBase = 0.0 Then
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
            Else
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
            End If

            topLink(3) = corridorLinks.Add(topPoint(3), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))

            ' The shape is built from the four links in ring order.
            corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodePave1, ","))
        End If

        ' project Pavement 2 condition
        If vDepthPavement2 > 0.0 Then
            ' Pavement 2 hangs directly under pavement 1, so its top is the lane edge lowered by
            ' the pavement 1 depth. With no pavement 1 the offset is 0 and it starts at the
            ' surface.
            Dim topPoint(3) As Point
            Dim topLink(3) As Link

            'shoulder pavement edge
            topPoint(0) = corridorPoints.Add(topPointArray(0).Offset, topPointArray(0).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))

            'shoulder paved edge
            If vDepthPavement1 = 0 Then
                ' With no pavement 1, pavement 2 forms the surface and its outer top corner takes
                ' the edge-of-paved-shoulder code.
                topPoint(1) = corridorPoints.Add(topPoint(0).Offset + (ShoulderPavementWidth * flip), topPoint(0).Elevation + (ShoulderPavementWidth * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
            Else
                topPoint(1) = corridorPoints.Add(topPoint(0).Offset + (ShoulderPavementWidth * flip), topPoint(0).Elevation + (ShoulderPavementWidth * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            End If
            'bottom of pavemnt pt
            topPoint(2) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            ' The inner bottom corner is dropped vertically from the inner top corner, keeping the
            ' layer thickness constant.
            topPoint(3) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))

            topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default + "," + vShapeCodePave2, ","))
            topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            ' Pavement 2's bottom is the datum only when no base is drawn under it.
            If vDepthBase = 0.0 Then
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
            Else
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            End If
            topLink(3) = corridorLinks.Add(topPoint(3), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodePave2, ","))
        End If

        ' project base condition
        If vDepthBase > 0.0 Then


            ' With no inside extension, the base is a plain four-sided shape. Its top starts under
            ' both pavement layers and runs the paved width plus the outside extension.
            If vInsideExtension = 0 Then 'Insd slop start under outside edge of pave
                Dim topPoint(3) As Point
                Dim topLink(3) As Link

                'shoulder pavement edge
                topPoint(0) = corridorPoints.Add(topPointArray(0).Offset, topPointArray(0).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))

                'shoulder paved edge
                If vDepthPavement1 = 0 And vDepthPavement2 = 0 Then
                    ' When both pavement depths are 0, the base top is the finished surface, so
                    ' its outer top corner gets the edge-of-paved-shoulder code.
                    topPoint(1) = corridorPoints.Add(topPoint(0).Offset + ((Me.ShoulderPavementWidth + vOutsideExtension) * Me.flip), topPoint(0).Elevation + ((Me.ShoulderPavementWidth + vOutsideExtension) * Me.frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(Me.vPointCodeEdgeOfPavedShoulder, ","))
                Else
                    topPoint(1) = corridorPoints.Add(topPoint(0).Offset + ((Me.ShoulderPavementWidth + vOutsideExtension) * Me.flip), topPoint(0).Elevation + ((Me.ShoulderPavementWidth + vOutsideExtension) * Me.frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                End If
                'bottom of base pt
                topPoint(2) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                ' The inner bottom corner is a straight drop of the base depth below the inner top
                ' corner.
                topPoint(3) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))

                ' The base top link carries the base shape code in addition to its link code.
                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault + "," + Me.vShapeCodeBase, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault, ","))
                ' The base bottom is the datum only when no subbase is drawn under it. The subbase
                ' bottom link carries the datum code instead.
                If vDepthSubbase = 0 Then
                    topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                Else
                    topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                End If

                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))

                ' The ring-ordered links form the base shape.
                corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodeBase, ","))
                '++++++++++++++++++start of subase++++++++++++++++++++

                If vDepthSubbase > 0.0 Then
                    Dim topPoint2(3) As Point
                    Dim topLink2(3) As Link

                    ' The subbase starts at the outer bottom corner of the base and drops
                    ' vertically by the subbase depth.
                    topPoint2(0) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    topPoint2(1) = corridorPoints.Add(topPoint2(0).Offset, topPoint2(0).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    'Create slope transition from paved shoulder to shoulder and its offset
                    If SubbaseSlopeIndex = 0 Then
                        ' With index 0, the subbase bottom runs parallel to the base bottom.
                        topPoint2(2) = corridorPoints.Add(topPoint(3).Offset, topPoint(3).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    Else
                        ' With a nonzero index, the inner bottom corner is offset by AdjLaneSlope
                        ' across the base width. Example with flip 1: width 5 and AdjLaneSlope
                        ' -0.02 give an elevation 0.10 above the outer subbase bottom.
                        topPoint2(2) = corridorPoints.Add(topPoint(3).Offset, topPoint2(1).Elevation - (Me.AdjLaneSlope * System.Math.Abs(topPoint(3).Offset - topPoint(2).Offset) * Me.flip), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    End If

                    ' The subbase's inner top corner sits exactly on the base's inner bottom
                    ' corner, so the two shapes share that edge.
                    topPoint2(3) = corridorPoints.Add(topPoint(3).Offset, topPoint(3).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))

                    topLink2(0) = corridorLinks.Add(topPoint2(0), topPoint2(1), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    ' The subbase bottom link carries the datum code; the top link carries the
                    ' shape code.
                    topLink2(1) = corridorLinks.Add(topPoint2(1), topPoint2(2), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vLinkCodeDatum, ","))
                    topLink2(2) = corridorLinks.Add(topPoint2(2), topPoint2(3), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    topLink2(3) = corridorLinks.Add(topPoint2(3), topPoint2(0), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vShapeCodeSubBase, ","))
                    corridorShapes.Add(topLink2, FDOTSA.FDOTSAUtilities.FormatCodes(Me.vShapeCodeSubBase, ","))
                End If
                '++++++++++++++++++++++++++end subbase++++++++
            Else  ' section with inside extension greater than zero
                ' With an inside extension, the base becomes six-sided: only InsideExtensionDepth
                ' thick across InsideExtension from the inner face, then full depth outward.
                Dim topPoint(5) As Point
                Dim topLink(5) As Link

                ' Top-inner corner of the base, under both pavement layers at the lane-edge
                ' offset.
                topPoint(0) = corridorPoints.Add(topPointArray(0).Offset, topPointArray(0).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                If vDepthPavement1 = 0 And vDepthPavement2 = 0 Then
                    topPoint(1) = corridorPoints.Add(topPoint(0).Offset + ((ShoulderPavementWidth + vOutsideExtension) * flip), topPoint(0).Elevation + ((ShoulderPavementWidth + vOutsideExtension) * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
                Else
                    topPoint(1) = corridorPoints.Add(topPoint(0).Offset + ((ShoulderPavementWidth + vOutsideExtension) * flip), topPoint(0).Elevation + ((ShoulderPavementWidth + vOutsideExtension) * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                End If

                ' Outer bottom corner, a full base depth below the outer top corner.
                topPoint(2) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' The inner face drops only InsideExtensionDepth, forming the thin part of the
                ' step.
                topPoint(5) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vInsideExtensionDepth, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' The step's top runs outward InsideExtension along AdjLaneSlope. Example:
                ' pavement depths 0.625, inside depth 0.25, extension 2, slope -0.02 put it at (2,
                ' -0.915).
                topPoint(4) = corridorPoints.Add(topPoint(5).Offset + vInsideExtension * flip, topPoint(5).Elevation + vInsideExtension * AdjLaneSlope, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' From the step corner the face drops the remaining base depth. Continuing the
                ' example with base depth 0.667 gives -0.915 - 0.417 = -1.332.
                topPoint(3) = corridorPoints.Add(topPoint(4).Offset, topPoint(4).Elevation - (vDepthBase - vInsideExtensionDepth), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))

                ' The ring runs 0-1-2-3-4-5 and back to 0, tracing the top, the outer face, the
                ' bottom, the step and the inner face.
                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vShapeCodeBase, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                If vDepthSubbase = 0 Then
                    topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                Else
                    topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                End If

                ' Vertical face of the step, from the full-depth bottom up to the end of the thin
                ' part.
                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                ' Top of the thin part, from the step back to the inner face.
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                topLink(5) = corridorLinks.Add(topPoint(5), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodeBase, ","))


                '++++++++++++++++++start of subase++++++++++++++++++++

                If vDepthSubbase > 0.0 Then
                    ' The subbase spans only the full-depth part of the base, from its outer
                    ' bottom corner in to the step.
                    Dim topPoint2(3) As Point
                    Dim topLink2(3) As Link

                    topPoint2(0) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    topPoint2(1) = corridorPoints.Add(topPoint2(0).Offset, topPoint2(0).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))

                    If SubbaseSlopeIndex = 0 Then
                        ' With index 0, the inner subbase corner sits one subbase depth below the
                        ' step's bottom corner.
                        topPoint2(2) = corridorPoints.Add(topPoint(4).Offset, topPoint(3).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    Else
                        ' With a nonzero index, the offset is taken as the horizontal span between
                        ' the base's outer bottom corner and the step, times AdjLaneSlope and
                        ' flip. This is measured from the outer subbase bottom, as in the
                        ' unstepped case.
                        topPoint2(2) = corridorPoints.Add(topPoint(4).Offset, topPoint2(1).Elevation - (Me.AdjLaneSlope * Math.Abs(topPoint(3).Offset - topPoint(2).Offset) * Me.flip), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    End If

                    topPoint2(3) = corridorPoints.Add(topPoint(3).Offset, topPoint(3).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))

                    topLink2(0) = corridorLinks.Add(topPoint2(0), topPoint2(1), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    topLink2(1) = corridorLinks.Add(topPoint2(1), topPoint2(2), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vLinkCodeDatum, ","))
                    topLink2(2) = corridorLinks.Add(topPoint2(2), topPoint2(3), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    topLink2(3) = corridorLinks.Add(topPoint2(3), topPoint2(0), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vShapeCodeSubBase, ","))
                    corridorShapes.Add(topLink2, FDOTSA.FDOTSAUtilities.FormatCodes(Me.vShapeCodeSubBase, ","))
                End If
                '++++++++++++++++++++++++++end of subbase++++++++
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds six-sided layer shapes whose tops run from the lane edge to the breakover on the
    ''' front slope, then past it on the back slope to the paved edge. Each lower layer repeats the
    ''' outline lowered by the layers above.
    ''' </summary>
    Private Sub InsertByLaneEdgePaveGreaterThanBreakOver(ByVal topPointArray() As Point, ByRef corridorPoints As PointCollection, ByRef corridorLinks As LinkCollection, ByRef corridorShapes As ShapeCollection)
        If vDepthPavement1 > 0.0 Then 'pave 1 present
            ' The sod link runs from the paved edge to the outer edge, added only when pavement 1
            ' exists and unpaved width remains.
            If ShoulderPavementWidth < FullShoulderWidth Then
                'stretch sod to end of paved shoulder
                Dim topPointTemp As Point = corridorPoints.Add(topPointArray(2).Offset - ((FullShoulderWidth - ShoulderPavementWidth) * flip), topPointArray(2).Elevation - ((FullShoulderWidth - ShoulderPavementWidth) * backShoulderSlope), "")
                ' The paved edge is measured back from the outer edge along the back slope.
                ' Example: full width 12, paved width 8, back slope -0.02 and outer edge (12,
                ' 0.00) give (8, 0.08).
                corridorLinks.Add(topPointTemp, topPointArray(2), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeSod, ","))
            End If

            ' Corner order 0 lane edge, 1 breakover, 2 paved edge, then 3, 4 and 5 directly below
            ' them in reverse. Links follow that ring.
            Dim topPoint(5) As Point
            Dim topLink(5) As Link

            topPoint(0) = corridorPoints.Add(topPointArray(0).Offset, topPointArray(0).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            topPoint(1) = corridorPoints.Add(topPointArray(1).Offset, topPointArray(1).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            ' The paved edge is reached from the breakover by (paved width - breakover) along the
            ' back slope. With breakover (6, 0.12), width 8 and back slope -0.02, it lands at (8,
            ' 0.08), matching the sod start.
            topPoint(2) = corridorPoints.Add(topPoint(1).Offset + ((ShoulderPavementWidth - BreakoverLocation) * flip), topPoint(1).Elevation + ((ShoulderPavementWidth - BreakoverLocation) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
            topPoint(3) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            topPoint(4) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            topPoint(5) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))

            ' Both top links carry the shape code, one for each slope segment.
            topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default + "," + vShapeCodePave1, ","))
            topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default + "," + vShapeCodePave1, ","))
            topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
            ' Both bottom segments are datum only when nothing is drawn below pavement 1.
            If vDepthPavement2 = 0.0 And vDepthBase = 0.0 Then
                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
            Else
                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
            End If
            topLink(5) = corridorLinks.Add(topPoint(5), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
            corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodePave1, ","))
        End If

        ' project Pavement 2 condition
        If vDepthPavement2 > 0.0 Then
            Dim topPoint(5) As Point
            Dim topLink(5) As Link

            ' Pavement 2's top corners are the lane-edge and breakover points lowered by the
            ' pavement 1 depth.
            topPoint(0) = corridorPoints.Add(topPointArray(0).Offset, topPointArray(0).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            topPoint(1) = corridorPoints.Add(topPointArray(1).Offset, topPointArray(1).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            If vDepthPavement1 = 0 Then
                ' With no pavement 1, pavement 2's outer top corner is the surface edge of paving
                ' and takes that point code.
                topPoint(2) = corridorPoints.Add(topPoint(1).Offset + ((ShoulderPavementWidth - BreakoverLocation) * flip), topPoint(1).Elevation + ((ShoulderPavementWidth - BreakoverLocation) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
            Else
                topPoint(2) = corridorPoints.Add(topPoint(1).Offset + ((ShoulderPavementWidth - BreakoverLocation) * flip), topPoint(1).Elevation + ((ShoulderPavementWidth - BreakoverLocation) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            End If

            topPoint(3) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            topPoint(4) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            topPoint(5) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))

            topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default + "," + vShapeCodePave2, ","))
            topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default + "," + vShapeCodePave2, ","))
            topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            If vDepthBase = 0.0 Then
                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
            Else
                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            End If
            topLink(5) = corridorLinks.Add(topPoint(5), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodePave2, ","))
        End If

        ' project base condition
        If vDepthBase > 0.0 Then


            ' Base without inside extension: six corners following the surface break. Its outer
            ' top corner extends past the paved edge by the outside extension.
            If vInsideExtension = 0 Then 'Insd slop start under outside edge of pave
                Dim topPoint(5) As Point
                Dim topLink(5) As Link

                ' The top corners sit under the lane edge and the breakover, lowered by both
                ' pavement depths.
                topPoint(0) = corridorPoints.Add(topPointArray(0).Offset, topPointArray(0).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                topPoint(1) = corridorPoints.Add(topPointArray(1).Offset, topPointArray(1).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                'shoulder paved edge
                If vDepthPavement1 = 0 And vDepthPavement2 = 0 Then
                    ' The distance from the breakover is (paved width + outside extension -
                    ' breakover), along the back slope.
                    topPoint(2) = corridorPoints.Add(topPoint(1).Offset + ((ShoulderPavementWidth + vOutsideExtension - BreakoverLocation) * flip), topPoint(1).Elevation + ((ShoulderPavementWidth + vOutsideExtension - BreakoverLocation) * Me.backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(Me.vPointCodeEdgeOfPavedShoulder, ","))
                Else
                    topPoint(2) = corridorPoints.Add(topPoint(1).Offset + ((ShoulderPavementWidth + vOutsideExtension - BreakoverLocation) * flip), topPoint(1).Elevation + ((ShoulderPavementWidth + vOutsideExtension - BreakoverLocation) * Me.backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                End If
                ' The bottom corners are straight drops of the base depth, so the base bottom is
                ' parallel to its top.
                topPoint(3) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                topPoint(4) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                topPoint(5) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))

                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault + "," + Me.vShapeCodeBase, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault + "," + Me.vShapeCodeBase, ","))
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault, ","))
                If vDepthSubbase = 0 Then
                    ' With no subbase, each bottom segment carries both the base code and the
                    ' datum code.
                    topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault + "," + Me.vLinkCodeDatum, ","))
                    topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault + "," + Me.vLinkCodeDatum, ","))
                Else
                    topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault, ","))
                    topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault, ","))
                End If

                topLink(5) = corridorLinks.Add(topPoint(5), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault, ","))
                corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(Me.vShapeCodeBase, ","))
                '++++++++++++++++++start of subase++++++++++++++++++++

                If vDepthSubbase > 0.0 Then
                    ' The subbase copies the base's three bottom corners as its top and drops each
                    ' by the subbase depth. SubbaseSlopeIndex is not consulted here.
                    Dim topPoint2(5) As Point
                    Dim topLink2(5) As Link

                    ' The corners are copied in reverse order (5, 4, 3), so the subbase ring runs
                    ' from the lane side outward along its top.
                    topPoint2(0) = corridorPoints.Add(topPoint(5).Offset, topPoint(5).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(1) = corridorPoints.Add(topPoint(4).Offset, topPoint(4).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(2) = corridorPoints.Add(topPoint(3).Offset, topPoint(3).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(3) = corridorPoints.Add(topPoint2(2).Offset, topPoint2(2).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(4) = corridorPoints.Add(topPoint2(1).Offset, topPoint2(1).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(5) = corridorPoints.Add(topPoint2(0).Offset, topPoint2(0).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))

                    topLink2(0) = corridorLinks.Add(topPoint2(0), topPoint2(1), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vShapeCodeSubBase, ","))
                    topLink2(1) = corridorLinks.Add(topPoint2(1), topPoint2(2), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vShapeCodeSubBase, ","))
                    topLink2(2) = corridorLinks.Add(topPoint2(2), topPoint2(3), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    topLink2(3) = corridorLinks.Add(topPoint2(3), topPoint2(4), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                    topLink2(4) = corridorLinks.Add(topPoint2(4), topPoint2(5), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                    topLink2(5) = corridorLinks.Add(topPoint2(5), topPoint2(0), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    Dim outputShape As Autodesk.Civil.DatabaseServices.Shape = corridorShapes.Add(topLink2, FDOTSA.FDOTSAUtilities.FormatCodes(Me.vShapeCodeSubBase, ","))
                End If
                '++++++++++++++++++++++++++end subbase++++++++
            Else  ' section with inside extension greater than zero
                ' Base with inside extension: eight corners. They combine the bend at the
                ' breakover with the thin step next to the inner face.
                Dim topPoint(7) As Point
                Dim topLink(7) As Link

                topPoint(0) = corridorPoints.Add(topPointArray(0).Offset, topPointArray(0).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                topPoint(1) = corridorPoints.Add(topPointArray(1).Offset, topPointArray(1).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                'shoulder paved edge
                If vDepthPavement1 = 0 And vDepthPavement2 = 0 Then
                    topPoint(2) = corridorPoints.Add(topPoint(1).Offset + ((ShoulderPavementWidth + vOutsideExtension - BreakoverLocation) * flip), topPoint(1).Elevation + ((ShoulderPavementWidth + vOutsideExtension - BreakoverLocation) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
                Else
                    topPoint(2) = corridorPoints.Add(topPoint(1).Offset + ((ShoulderPavementWidth + vOutsideExtension - BreakoverLocation) * flip), topPoint(1).Elevation + ((ShoulderPavementWidth + vOutsideExtension - BreakoverLocation) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                End If
                topPoint(3) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                topPoint(4) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' The inner face drops only InsideExtensionDepth before turning outward.
                topPoint(7) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vInsideExtensionDepth, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' The step top runs InsideExtension outward along AdjLaneSlope, not along the
                ' shoulder slope.
                topPoint(6) = corridorPoints.Add(topPoint(7).Offset + (vInsideExtension * flip), topPoint(7).Elevation + (vInsideExtension * AdjLaneSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' The step face drops the remaining base depth, so the point lies at full depth
                ' under the step corner.
                topPoint(5) = corridorPoints.Add(topPoint(6).Offset, topPoint(6).Elevation - (vDepthBase - vInsideExtensionDepth), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))

                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vShapeCodeBase, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vShapeCodeBase, ","))
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                If vDepthSubbase = 0 Then
                    topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vLinkCodeDatum, ","))
                    topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vLinkCodeDatum, ","))
                Else
                    topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                    topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                End If
                topLink(5) = corridorLinks.Add(topPoint(5), topPoint(6), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                ' The thin step's top link carries only the datum code.
                topLink(6) = corridorLinks.Add(topPoint(6), topPoint(7), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                topLink(7) = corridorLinks.Add(topPoint(7), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                Dim outputShape As Autodesk.Civil.DatabaseServices.Shape = corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodeBase, ","))

                '++++++++++++++++++start of subase++++++++++++++++++++

                If vDepthSubbase > 0.0 Then
                    ' The subbase lies under the full-depth bottom only: the step corner, the
                    ' point under the breakover and the outer bottom corner.
                    Dim topPoint2(5) As Point
                    Dim topLink2(5) As Link

                    topPoint2(0) = corridorPoints.Add(topPoint(5).Offset, topPoint(5).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(1) = corridorPoints.Add(topPoint(4).Offset, topPoint(4).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(2) = corridorPoints.Add(topPoint(3).Offset, topPoint(3).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(3) = corridorPoints.Add(topPoint2(2).Offset, topPoint2(2).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(4) = corridorPoints.Add(topPoint2(1).Offset, topPoint2(1).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(5) = corridorPoints.Add(topPoint2(0).Offset, topPoint2(0).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))

                    topLink2(0) = corridorLinks.Add(topPoint2(0), topPoint2(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault + "," + vShapeCodeSubBase, ","))
                    topLink2(1) = corridorLinks.Add(topPoint2(1), topPoint2(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault + "," + vShapeCodeSubBase, ","))
                    topLink2(2) = corridorLinks.Add(topPoint2(2), topPoint2(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    topLink2(3) = corridorLinks.Add(topPoint2(3), topPoint2(4), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                    topLink2(4) = corridorLinks.Add(topPoint2(4), topPoint2(5), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                    topLink2(5) = corridorLinks.Add(topPoint2(5), topPoint2(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    corridorShapes.Add(topLink2, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodeSubBase, ","))
                End If
                '++++++++++++++++++++++++++end subbase++++++++
            End If
        End If
    End Sub

    ''' <summary>
    ''' Routes outside-edge geometry by where the paved edge lands. The paving is measured from the
    ''' lane-side point, topPoint(2), back toward the outside edge.
    ''' </summary>
    Private Sub InsertionByOutsideEdge(ByVal topPointArray() As Point, ByRef corridorPoints As PointCollection, ByRef corridorLinks As LinkCollection, ByRef corridorShapes As ShapeCollection)

        'check to see if shoulder pavement width is less than breakover
        If ShoulderPavementWidth <= BreakoverLocation Then
            ' The paved edge lies on the front segment between the lane side and the breakover, or
            ' exactly at the breakover.
            InsertByOutsideEdgePaveLessThanBreakOver(topPointArray, corridorPoints, corridorLinks, corridorShapes)

        ElseIf ShoulderPavementWidth > BreakoverLocation Then    'stretch shoulder pavement to edge of pavement

            ' The paved edge lies on the back segment, so the layer shapes bend under the
            ' breakover.
            InsertByOutsideEdgePaveGreaterThanBreakOver(topPointArray, corridorPoints, corridorLinks, corridorShapes)
        End If
    End Sub

    ''' <summary>
    ''' Builds four-sided layer shapes that start at the lane side and run ShoulderPavementWidth
    ''' back toward the outside edge along the front slope. Horizontal steps subtract flip, and
    ''' elevations subtract width times the front slope.
    ''' </summary>
    Private Sub InsertByOutsideEdgePaveLessThanBreakOver(ByVal topPointArray() As Point, ByRef corridorPoints As PointCollection, ByRef corridorLinks As LinkCollection, ByRef corridorShapes As ShapeCollection)
        ' project Pavement 1 condition
        If vDepthPavement1 > 0.0 Then

            ' Sod links cover the unpaved part: the whole back segment, plus the front segment
            ' from the breakover to the paved edge. They are drawn only when pavement 1 exists.
            If ShoulderPavementWidth < FullShoulderWidth Then
                ' Paved edge reached forward from the breakover. Example: breakover (6, 0.30),
                ' breakover distance 6, paved width 4, front slope 0.05 give (8, 0.40), the same
                ' point as 4 back from the lane side (12, 0.60).
                Dim topPointTemp As Point = corridorPoints.Add(topPointArray(1).Offset + ((BreakoverLocation - ShoulderPavementWidth) * flip), topPointArray(1).Elevation + ((BreakoverLocation - ShoulderPavementWidth) * frontShoulderSlope), "")
                ' The sod link on the back segment is added before the breakover check, so it
                ' exists even when the paved edge sits on the breakover.
                corridorLinks.Add(topPointArray(0), topPointArray(1), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeSod, ","))
                ' When the paved edge equals the breakover, this link would have zero length, so
                ' it is skipped.
                If BreakoverLocation <> ShoulderPavementWidth Then
                    corridorLinks.Add(topPointArray(1), topPointTemp, FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeSod, ","))
                End If
            End If

            ' Corner order 0 lane side, 1 paved edge, 2 below the paved edge, 3 below the lane
            ' side.
            Dim topPoint(3) As Point
            Dim topLink(3) As Link

            'shoulder pavement edge
            topPoint(0) = corridorPoints.Add(topPointArray(2).Offset, topPointArray(2).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            'shoulder paved edge
            topPoint(1) = corridorPoints.Add(topPoint(0).Offset - (ShoulderPavementWidth * flip), topPoint(0).Elevation - (ShoulderPavementWidth * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
            'bottom of pavemnt pt
            topPoint(2) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            'shoulder pavement edge
            topPoint(3) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))

            ' The top link carries the pavement 1 shape code along with its link code.
            topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default + "," + vShapeCodePave1, ","))
            topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
            ' Pavement 1's bottom is the datum only when neither a base nor pavement 2 is drawn
            ' below it.
            If vDepthBase = 0.0 And vDepthPavement2 = 0.0 Then
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
            Else
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
            End If
            topLink(3) = corridorLinks.Add(topPoint(3), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))

            corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodePave1, ","))
        End If

        ' project Pavement 2 condition
        If vDepthPavement2 > 0.0 Then
            ' Pavement 2 starts at the lane side lowered by the pavement 1 depth and runs back the
            ' same paved width.
            Dim topPoint(3) As Point
            Dim topLink(3) As Link

            'shoulder pavement edge
            topPoint(0) = corridorPoints.Add(topPointArray(2).Offset, topPointArray(2).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))

            'shoulder paved edge
            If vDepthPavement1 = 0 Then
                ' With no pavement 1, this corner is the surface edge of paving and gets that
                ' code.
                topPoint(1) = corridorPoints.Add(topPoint(0).Offset - (ShoulderPavementWidth * flip), topPoint(0).Elevation - (ShoulderPavementWidth * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
            Else
                topPoint(1) = corridorPoints.Add(topPoint(0).Offset - (ShoulderPavementWidth * flip), topPoint(0).Elevation - (ShoulderPavementWidth * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            End If

            'bottom of pavemnt pt
            topPoint(2) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            topPoint(3) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))

            topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default + "," + vShapeCodePave2, ","))
            topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            ' Pavement 2's bottom is the datum only when no base is drawn.
            If vDepthBase = 0.0 Then
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
            Else
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            End If

            topLink(3) = corridorLinks.Add(topPoint(3), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodePave2, ","))
        End If

        ' project base condition
        If vDepthBase > 0.0 Then

            ' Base without inside extension: a four-sided shape, the paved width plus the outside
            ' extension long, under both pavement layers.
            If vInsideExtension = 0 Then 'Insd slop start under outside edge of pave
                Dim topPoint(3) As Point
                Dim topLink(3) As Link

                'shoulder pavement edge
                topPoint(0) = corridorPoints.Add(topPointArray(2).Offset, topPointArray(2).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))

                'shoulder paved edge
                If vDepthPavement1 = 0 And vDepthPavement2 = 0 Then
                    ' Stepping back by (paved width + outside extension) along the front slope
                    ' reaches the outer top corner. Its code depends on whether any pavement lies
                    ' above.
                    topPoint(1) = corridorPoints.Add(topPoint(0).Offset - ((ShoulderPavementWidth + vOutsideExtension) * flip), topPoint(0).Elevation - ((ShoulderPavementWidth + vOutsideExtension) * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
                Else
                    topPoint(1) = corridorPoints.Add(topPoint(0).Offset - ((ShoulderPavementWidth + vOutsideExtension) * flip), topPoint(0).Elevation - ((ShoulderPavementWidth + vOutsideExtension) * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                End If
                'bottom of base pt
                topPoint(2) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                topPoint(3) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))

                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vShapeCodeBase, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                If vDepthSubbase = 0 Then
                    ' With no subbase, the base bottom carries both the base code and the datum
                    ' code.
                    topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vLinkCodeDatum, ","))
                Else
                    topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                End If

                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodeBase, ","))

                '++++++++++++++++++++++++ start sub base +++++++++++++++

                If vDepthSubbase > 0.0 Then
                    ' The subbase is a four-sided shape hanging the subbase depth below the base
                    ' bottom. SubbaseSlopeIndex is not used here.
                    Dim topPoint2(3) As Point
                    Dim topLink2(3) As Link

                    ' The subbase's top corners are copies of the base's bottom corners, so the
                    ' layers share that edge.
                    topPoint2(0) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(1) = corridorPoints.Add(topPoint(3).Offset, topPoint(3).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(2) = corridorPoints.Add(topPoint2(1).Offset, topPoint2(1).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(3) = corridorPoints.Add(topPoint2(0).Offset, topPoint2(0).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))

                    topLink2(0) = corridorLinks.Add(topPoint2(0), topPoint2(1), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vShapeCodeSubBase, ","))
                    topLink2(1) = corridorLinks.Add(topPoint2(1), topPoint2(2), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    topLink2(2) = corridorLinks.Add(topPoint2(2), topPoint2(3), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vLinkCodeDatum, ","))
                    topLink2(3) = corridorLinks.Add(topPoint2(3), topPoint2(0), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    corridorShapes.Add(topLink2, FDOTSA.FDOTSAUtilities.FormatCodes(Me.vShapeCodeSubBase, ","))
                End If

                '++++++++++++++++++++++++++end sub base+++++++++
            Else  ' section with inside extension greater than zero
                ' Base with inside extension: six corners. The full-depth bottom stops
                ' InsideExtension short of the lane side, where a thinner part of depth
                ' InsideExtensionDepth remains.
                Dim topPoint(5) As Point
                Dim topLink(5) As Link

                ' Top corner at the lane side, lowered by both pavement depths.
                topPoint(0) = corridorPoints.Add(topPointArray(2).Offset, topPointArray(2).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' The point code is chosen inline: edge of paved shoulder when no pavement lies
                ' above, otherwise the base point code.
                topPoint(1) = corridorPoints.Add(topPointArray(2).Offset - ((Me.ShoulderPavementWidth + vOutsideExtension) * Me.flip), topPoint(0).Elevation - ((Me.ShoulderPavementWidth + vOutsideExtension) * Me.frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(If(vDepthPavement1 = 0 And vDepthPavement2 = 0, Me.vPointCodeEdgeOfPavedShoulder, Me.PointCodeBaseDefault), ","))
                topPoint(2) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                ' Runs forward from the outer bottom corner along the front slope by (paved +
                ' outside extension - inside extension). Example: lane side at 12, paved 4, no
                ' outside extension, inside extension 1 put it at offset 11.
                topPoint(3) = corridorPoints.Add(topPoint(2).Offset + ((Me.ShoulderPavementWidth + vOutsideExtension - vInsideExtension) * Me.flip), topPoint(2).Elevation + ((Me.ShoulderPavementWidth + vOutsideExtension - vInsideExtension) * Me.frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                ' The lane-side face drops only InsideExtensionDepth.
                topPoint(5) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vInsideExtensionDepth, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' The step corner sits above the bottom corner, one inside extension back from the
                ' lane-side face. Its elevation is set by AdjLaneSlope, so with -0.02 and
                ' extension 1 it is 0.02 above the face's lower end.
                topPoint(4) = corridorPoints.Add(topPoint(3).Offset, topPoint(5).Elevation - Me.vInsideExtension * Me.AdjLaneSlope, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))

                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vShapeCodeBase, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                If vDepthSubbase = 0 Then
                    topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vLinkCodeDatum, ","))
                Else
                    topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                End If

                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                ' The top of the thin part carries only the datum code.
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                topLink(5) = corridorLinks.Add(topPoint(5), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodeBase, ","))

                '+++++++++++++++++++++++++start of subase++++++

                If vDepthSubbase > 0.0 Then
                    ' The subbase hangs below the full-depth bottom segment, between the outer
                    ' bottom corner and the step.
                    Dim topPoint2(3) As Point
                    Dim topLink2(3) As Link

                    topPoint2(0) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(1) = corridorPoints.Add(topPoint(3).Offset, topPoint(3).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(2) = corridorPoints.Add(topPoint2(1).Offset, topPoint2(1).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(3) = corridorPoints.Add(topPoint2(0).Offset, topPoint2(0).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))

                    topLink2(0) = corridorLinks.Add(topPoint2(0), topPoint2(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    topLink2(1) = corridorLinks.Add(topPoint2(1), topPoint2(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    topLink2(2) = corridorLinks.Add(topPoint2(2), topPoint2(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault + "," + vLinkCodeDatum, ","))
                    topLink2(3) = corridorLinks.Add(topPoint2(3), topPoint2(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    corridorShapes.Add(topLink2, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodeSubBase, ","))
                End If
                '++++++++++++++++++++++++end sub-base+++++++++
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds six-sided layer shapes from the lane side through the breakover to a paved edge on
    ''' the back segment. Every layer follows that bend and sits under the layers above.
    ''' </summary>
    Private Sub InsertByOutsideEdgePaveGreaterThanBreakOver(ByVal topPointArray() As Point, ByRef corridorPoints As PointCollection, ByRef corridorLinks As LinkCollection, ByRef corridorShapes As ShapeCollection)
        ' project Pavement 1 condition
        ''''''''''''''''''''''''''''''''      
        If vDepthPavement1 > 0.0 Then  'pave one present
            ' connect sod with end of shoulder
            ' and shoulder break
            Dim topPointTemp As Point
            ' When unpaved width remains, a sod link runs from the outside edge to the paved edge,
            ' which lies (full width - paved width) inward along the back slope.
            If ShoulderPavementWidth < FullShoulderWidth Then
                ' Example: full 12, paved 8, back slope 0.05 and outside edge (0,0) give (4,
                ' 0.20). This matches stepping 6 at 0.05 and then 2 at 0.05 down from the lane
                ' side at (12, 0.60).
                topPointTemp = corridorPoints.Add(topPointArray(0).Offset + ((FullShoulderWidth - ShoulderPavementWidth) * flip), topPointArray(0).Elevation + ((FullShoulderWidth - ShoulderPavementWidth) * backShoulderSlope), "")
                corridorLinks.Add(topPointArray(0), topPointTemp, FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeSod, ","))
            Else
                ' With the paved width equal to the full width, the paved edge is the outside edge
                ' itself. The copy carries the sod link code as its point code.
                topPointTemp = corridorPoints.Add(topPointArray(0).Offset, topPointArray(0).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeSod, ","))
            End If

            ' Corner order 0 lane side, 1 breakover, 2 paved edge, then 3, 4 and 5 below them in
            ' reverse, forming the ring.
            Dim topPoint(5) As Point
            Dim topLink(5) As Link

            'shoulder pavement edge
            topPoint(0) = corridorPoints.Add(topPointArray(2).Offset, topPointArray(2).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            ' The shape's breakover corner reuses the top breakover position, so the pavement top
            ' keeps the same bend as the surface.
            topPoint(1) = corridorPoints.Add(topPointArray(1).Offset, topPointArray(1).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            ' The paved edge comes from topPointTemp, which the branch above always sets.
            topPoint(2) = corridorPoints.Add(topPointTemp.Offset, topPointTemp.Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            topPoint(3) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            topPoint(4) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))
            topPoint(5) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave1Default, ","))

            topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default + "," + vShapeCodePave1, ","))
            topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default + "," + vShapeCodePave1, ","))
            topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
            ' Both bottom segments become datum only when no pavement 2 and no base lie under
            ' pavement 1.
            If vDepthBase = 0.0 And vDepthPavement2 = 0.0 Then
                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
            Else
                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
            End If

            topLink(5) = corridorLinks.Add(topPoint(5), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave1Default, ","))
            corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodePave1, ","))
        End If

        ' project Pavement 2 condition
        If vDepthPavement2 > 0.0 Then
            ' Pavement 2 repeats the six-corner outline, lowered by the pavement 1 depth.
            Dim topPoint(5) As Point
            Dim topLink(5) As Link

            topPoint(0) = corridorPoints.Add(topPointArray(2).Offset, topPointArray(2).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            topPoint(1) = corridorPoints.Add(topPointArray(1).Offset, topPointArray(1).Elevation - vDepthPavement1, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            If vDepthPavement1 = 0 Then
                ' The paved edge is reached back from the breakover by (paved width - breakover)
                ' along the back slope. It takes the edge-of-paved code when no pavement 1 covers
                ' it.
                topPoint(2) = corridorPoints.Add(topPoint(1).Offset - ((ShoulderPavementWidth - BreakoverLocation) * flip), topPoint(1).Elevation - ((ShoulderPavementWidth - BreakoverLocation) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
            Else
                topPoint(2) = corridorPoints.Add(topPoint(1).Offset - ((ShoulderPavementWidth - BreakoverLocation) * flip), topPoint(1).Elevation - ((ShoulderPavementWidth - BreakoverLocation) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            End If
            topPoint(3) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            topPoint(4) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))
            topPoint(5) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodePave2Default, ","))

            topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default + "," + vShapeCodePave2, ","))
            topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default + "," + vShapeCodePave2, ","))
            topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            If vDepthBase = 0.0 Then
                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
            Else
                topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
                topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            End If
            topLink(5) = corridorLinks.Add(topPoint(5), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodePave2Default, ","))
            corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodePave2, ","))
        End If
        ' project base condition
        ''''''''''''''''''''''''''''''''
        If vDepthBase > 0.0 Then

            ' Base without inside extension: six corners under both pavement layers. It extends
            ' the outside extension past the paved edge.
            If vInsideExtension = 0 Then 'Insd slop start under outside edge of pave
                Dim topPoint(5) As Point
                Dim topLink(5) As Link

                ' shoulder pavement edge
                topPoint(0) = corridorPoints.Add(topPointArray(2).Offset, topPointArray(2).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                topPoint(1) = corridorPoints.Add(topPointArray(1).Offset, topPointArray(1).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))

                'shoulder paved edge
                If vDepthPavement1 = 0 And vDepthPavement2 = 0 Then
                    ' The offset is measured from the lane side by (paved + outside extension).
                    ' The elevation is measured from the breakover by (paved - breakover + outside
                    ' extension) along the back slope; both give the same point.
                    topPoint(2) = corridorPoints.Add(topPointArray(2).Offset - ((ShoulderPavementWidth + vOutsideExtension) * flip), topPoint(1).Elevation - ((ShoulderPavementWidth - BreakoverLocation + vOutsideExtension) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(Me.vPointCodeEdgeOfPavedShoulder, ","))
                Else
                    topPoint(2) = corridorPoints.Add(topPointArray(2).Offset - ((ShoulderPavementWidth + vOutsideExtension) * flip), topPoint(1).Elevation - ((ShoulderPavementWidth - BreakoverLocation + vOutsideExtension) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                End If
                ' Bottom corners are straight drops of the base depth, in reverse order under the
                ' top corners.
                topPoint(3) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                topPoint(4) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))
                topPoint(5) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeBaseDefault, ","))

                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault + "," + Me.vShapeCodeBase, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault + "," + Me.vShapeCodeBase, ","))
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault, ","))
                If vDepthSubbase = 0 Then
                    topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault + "," + Me.vLinkCodeDatum, ","))
                    ' With no subbase, the bottom segments carry both the datum and base codes.
                    topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(Me.vLinkCodeDatum + "," + Me.LinkCodeBaseDefault, ","))
                Else
                    topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault, ","))
                    topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault, ","))
                End If

                topLink(5) = corridorLinks.Add(topPoint(5), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeBaseDefault, ","))
                corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(Me.vShapeCodeBase, ","))

                '++++++++++++++++++++++++ start sub base +++++++++++++++
                If vDepthSubbase > 0.0 Then
                    ' The subbase copies the base's three bottom corners and drops each by the
                    ' subbase depth.
                    Dim topPoint2(5) As Point
                    Dim topLink2(5) As Link

                    ' The corners are copied in the order 3, 4, 5: outer corner, under-breakover
                    ' corner, lane-side corner.
                    topPoint2(0) = corridorPoints.Add(topPoint(3).Offset, topPoint(3).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(1) = corridorPoints.Add(topPoint(4).Offset, topPoint(4).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(2) = corridorPoints.Add(topPoint(5).Offset, topPoint(5).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(3) = corridorPoints.Add(topPoint2(2).Offset, topPoint2(2).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(4) = corridorPoints.Add(topPoint2(1).Offset, topPoint2(1).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))
                    topPoint2(5) = corridorPoints.Add(topPoint2(0).Offset, topPoint2(0).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(Me.PointCodeSubbaseDefault, ","))

                    topLink2(0) = corridorLinks.Add(topPoint2(0), topPoint2(1), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vShapeCodeSubBase, ","))
                    topLink2(1) = corridorLinks.Add(topPoint2(1), topPoint2(2), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault + "," + Me.vShapeCodeSubBase, ","))
                    topLink2(2) = corridorLinks.Add(topPoint2(2), topPoint2(3), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    topLink2(3) = corridorLinks.Add(topPoint2(3), topPoint2(4), FDOTSA.FDOTSAUtilities.FormatCodes(Me.vLinkCodeDatum + "," + Me.LinkCodeSubbaseDefault, ","))
                    topLink2(4) = corridorLinks.Add(topPoint2(4), topPoint2(5), FDOTSA.FDOTSAUtilities.FormatCodes(Me.vLinkCodeDatum + "," + Me.LinkCodeSubbaseDefault, ","))
                    topLink2(5) = corridorLinks.Add(topPoint2(5), topPoint2(0), FDOTSA.FDOTSAUtilities.FormatCodes(Me.LinkCodeSubbaseDefault, ","))
                    corridorShapes.Add(topLink2, FDOTSA.FDOTSAUtilities.FormatCodes(Me.vShapeCodeSubBase, ","))
                End If
                '++++++++++++++++++++++++++end sub base+++++++++

            Else  ' section with inside extension greater than zero
                ' Base with inside extension: eight corners. The full-depth bottom ends
                ' InsideExtension short of the lane side, and a thin part of InsideExtensionDepth
                ' fills the rest.
                Dim topPoint(7) As Point
                Dim topLink(7) As Link

                topPoint(0) = corridorPoints.Add(topPointArray(2).Offset, topPointArray(2).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                topPoint(1) = corridorPoints.Add(topPointArray(1).Offset, topPointArray(1).Elevation - vDepthPavement1 - vDepthPavement2, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                If vDepthPavement1 = 0 And vDepthPavement2 = 0 Then
                    topPoint(2) = corridorPoints.Add(topPointArray(2).Offset - ((ShoulderPavementWidth + vOutsideExtension) * flip), topPoint(1).Elevation - ((ShoulderPavementWidth - BreakoverLocation + vOutsideExtension) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(vPointCodeEdgeOfPavedShoulder, ","))
                Else
                    topPoint(2) = corridorPoints.Add(topPointArray(2).Offset - ((ShoulderPavementWidth + vOutsideExtension) * flip), topPoint(1).Elevation - ((ShoulderPavementWidth - BreakoverLocation + vOutsideExtension) * backShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                End If
                topPoint(3) = corridorPoints.Add(topPoint(2).Offset, topPoint(2).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                topPoint(4) = corridorPoints.Add(topPoint(1).Offset, topPoint(1).Elevation - vDepthBase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' Runs forward from under the breakover along the front slope by (breakover -
                ' inside extension), stopping directly below the step corner.
                topPoint(5) = corridorPoints.Add(topPoint(4).Offset + ((BreakoverLocation - vInsideExtension) * flip), topPoint(4).Elevation + ((BreakoverLocation - vInsideExtension) * frontShoulderSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                topPoint(7) = corridorPoints.Add(topPoint(0).Offset, topPoint(0).Elevation - vInsideExtensionDepth, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))
                ' The step corner lies one inside extension back from the lane-side face, with its
                ' elevation set by AdjLaneSlope. With breakover 6 and lane side at 12, both it and
                ' the corner below it sit at 12 minus the extension.
                topPoint(6) = corridorPoints.Add(topPoint(7).Offset - (vInsideExtension * flip), topPoint(7).Elevation - (vInsideExtension * AdjLaneSlope), FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeBaseDefault, ","))

                topLink(0) = corridorLinks.Add(topPoint(0), topPoint(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vShapeCodeBase, ","))
                topLink(1) = corridorLinks.Add(topPoint(1), topPoint(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault + "," + vShapeCodeBase, ","))
                topLink(2) = corridorLinks.Add(topPoint(2), topPoint(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                If vDepthSubbase = 0 Then
                    topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum + "," + LinkCodeBaseDefault, ","))
                    topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum + "," + LinkCodeBaseDefault, ","))
                Else
                    topLink(3) = corridorLinks.Add(topPoint(3), topPoint(4), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                    topLink(4) = corridorLinks.Add(topPoint(4), topPoint(5), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                End If
                topLink(5) = corridorLinks.Add(topPoint(5), topPoint(6), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                ' The top of the thin part carries only the datum code.
                topLink(6) = corridorLinks.Add(topPoint(6), topPoint(7), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum, ","))
                topLink(7) = corridorLinks.Add(topPoint(7), topPoint(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeBaseDefault, ","))
                corridorShapes.Add(topLink, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodeBase, ","))

                '+++++++++++++++++++++++start of sub base+++++++++++++++++++++
                If vDepthSubbase > 0.0 Then
                    ' The subbase lies under the full-depth bottom only: outer corner,
                    ' under-breakover corner and the corner below the step.
                    Dim topPoint2(5) As Point
                    Dim topLink2(5) As Link

                    topPoint2(0) = corridorPoints.Add(topPoint(3).Offset, topPoint(3).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(1) = corridorPoints.Add(topPoint(4).Offset, topPoint(4).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(2) = corridorPoints.Add(topPoint(5).Offset, topPoint(5).Elevation, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(3) = corridorPoints.Add(topPoint2(2).Offset, topPoint2(2).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(4) = corridorPoints.Add(topPoint2(1).Offset, topPoint2(1).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))
                    topPoint2(5) = corridorPoints.Add(topPoint2(0).Offset, topPoint2(0).Elevation - vDepthSubbase, FDOTSA.FDOTSAUtilities.FormatCodes(PointCodeSubbaseDefault, ","))

                    topLink2(0) = corridorLinks.Add(topPoint2(0), topPoint2(1), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault + "," + vShapeCodeSubBase, ","))
                    topLink2(1) = corridorLinks.Add(topPoint2(1), topPoint2(2), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault + "," + vShapeCodeSubBase, ","))
                    topLink2(2) = corridorLinks.Add(topPoint2(2), topPoint2(3), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    topLink2(3) = corridorLinks.Add(topPoint2(3), topPoint2(4), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum + "," + LinkCodeBaseDefault, ","))
                    topLink2(4) = corridorLinks.Add(topPoint2(4), topPoint2(5), FDOTSA.FDOTSAUtilities.FormatCodes(vLinkCodeDatum + "," + LinkCodeBaseDefault, ","))
                    topLink2(5) = corridorLinks.Add(topPoint2(5), topPoint2(0), FDOTSA.FDOTSAUtilities.FormatCodes(LinkCodeSubbaseDefault, ","))
                    corridorShapes.Add(topLink2, FDOTSA.FDOTSAUtilities.FormatCodes(vShapeCodeSubBase, ","))
                End If
                '++++++++++++++++++++++++++end sub base+++++++++
            End If
        End If
    End Sub
End Class

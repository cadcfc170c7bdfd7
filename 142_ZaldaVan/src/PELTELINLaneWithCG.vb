' Declares the inputs, targets and outputs of a corridor subassembly for the Autodesk Civil
' runtime, and provides two geometry helpers. Each Get*Implement override calls its base version
' first and then adds this class's own entries to the corridor state's long, double and string
' parameter collections. Those entries take their defaults from the constants and code fields
' declared at the top. ConnectPoints turns an ordered array of points into a closed ring of links,
' and GetFrontCurbHeightFromSlope works out a curb height difference from a slope.
Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports ElsaNo
Imports ElsaNo.CodesSpecific

Public Class PELTELINLaneWithCG
    Inherits ElsaNo.SATemplate

#Region "Parameters Constants"
    ''' <summary>
    ''' Integer defaults, registered in ParamsLong by GetInputParametersImplement.
    ''' </summary>
    Const SideDefault As Integer = 0
    Const hasAdjacentFlexiblePavementDefault As Integer = 0
    Const CurbTypeDefault As Integer = 2
    Const SuperElevationTypeDefault As Integer = 12

    ''' <summary>
    ''' Length defaults are in the same unit as the inch constants below, which divide by 12 to give
    ''' feet. For example, 1.5 / 12 = 0.125, the same value as DepthPavement1Default.
    ''' </summary>
    Const SlopeDefault As Double = -0.02
    Const WidthLaneDefault As Double = 12.0
    Const DepthPavement1Default As Double = 0.125
    Const DepthPavement2Default As Double = 0.5
    Const DepthBaseDefault As Double = 0.667
    Const DepthSubBaseDefault As Double = 1.0
    Const WidthExtensionBaseOutsideDefault As Double = 0.333
    Const QuarterInch As Double = 0.25 / 12
    Const OneAndOneHalfInch As Double = 1.5 / 12

    ''' <summary>
    ''' These are instance fields rather than Const because their values are read from Codes members
    ''' when the object is built.
    ''' </summary>
    Dim CodePointInsideEdgeDefault As String = Codes.ETW.Code
    Dim CodePointOutsideEdgeDefault As String = Codes.Lane.Code
    Dim CodePointEdgeOfBaseDefault As String = Codes.ETWBase.Code
    Dim CodeLinkFinishGradeDefault As String = Codes.Top.Code
    Dim CodeLinkSlopeLabelDefault As String = Codes.SlopeLabel.Code
    Dim CodeLinkBottomDefault As String = Codes.Datum.Code
    Dim CodeShapePavement1Default As String = Codes.Pave1.Code
    Dim CodeShapePavement2Default As String = Codes.Pave2.Code
    Dim CodeShapeBaseDefault As String = Codes.Base.Code
    Dim CodeShapeSubBaseDefault As String = Codes.SubBase.Code
    Dim CodePointLipDefault As String = Codes.Flange.Code
    Dim CodePointGutterDefault As String = Codes.Flowline_Gutter.Code
    Dim CodePointFaceDefault As String = Codes.Face_Curb.Code
    Dim CodePointBackDefault As String = Codes.BackCurb.Code
    ''' <summary>
    ''' Joins two codes into one string with ", ", so a single link gets both codes.
    ''' </summary>
    Dim CodeLinkTopDefault As String = Codes.Top.Code & ", " & Codes.TopCurb.Code
    Dim CodeShapeCurbDefault As String = Codes.Curb.Code

    Dim functionExitCode As Integer

#End Region
#Region "Override subassembly functions"
    ''' <summary>
    ''' Registers three targets after the base targets. The first two are added with kind value 4
    ''' and the profile with 5.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        With corridorState.ParamsLong
            .Add("TargetWidth", 4).DisplayName = "Lane Width Width"
            .Add("DropCurbTrigger", 4).DisplayName = "Drop Curb Trigger Line"
            .Add("TargetProfile", 5).DisplayName = "Target Profile"
        End With
    End Sub

    ''' <summary>
    ''' Registers the defaults by type after the base parameters. The string keys do not always
    ''' match the field names; for example, CodeFinishGrade takes CodeLinkFinishGradeDefault.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        With corridorState.ParamsLong
            .Add("Side", SideDefault)
            .Add("hasAdjacentFlexiblePavement", hasAdjacentFlexiblePavementDefault)
            .Add("CurbType", CurbTypeDefault)
            .Add("SuperElevationType", SuperElevationTypeDefault)
        End With

        With corridorState.ParamsDouble
            .Add("Slope", SlopeDefault)
            .Add("WidthLane", WidthLaneDefault)
            .Add("DepthPavement1", DepthPavement1Default)
            .Add("DepthPavement2", DepthPavement2Default)
            .Add("DepthBase", DepthBaseDefault)
            .Add("DepthSubBase", DepthSubBaseDefault)
            .Add("WidthExtensionBaseOutside", WidthExtensionBaseOutsideDefault)
        End With
        With corridorState.ParamsString
            .Add("CodePointInsideEdge", CodePointInsideEdgeDefault)
            .Add("CodePointOutsideEdge", CodePointOutsideEdgeDefault)
            .Add("CodeFinishGrade", CodeLinkFinishGradeDefault)
            .Add("CodePavement1", CodeShapePavement1Default)
            .Add("CodePavement2", CodeShapePavement2Default)
            .Add("CodeBase", CodeShapeBaseDefault)
            .Add("CodeSubBase", CodeShapeSubBaseDefault)
            .Add("CodeBottom", CodeLinkBottomDefault)

            ' Curb point, link and shape codes, added to the same string collection as the lane
            ' codes.
            .Add("CodeLip", CodePointLipDefault)
            .Add("CodeGutter", CodePointGutterDefault)
            .Add("CodeFace", CodePointFaceDefault)
            .Add("CodeBack", CodePointBackDefault)
            .Add("CodeTop", CodeLinkTopDefault)
            .Add("CodeCurb", CodeShapeCurbDefault)
        End With
    End Sub

    ''' <summary>
    ''' Adds five of the double inputs again under the same names and defaults, with display names,
    ''' and marks each one with Output access.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        Dim prm As Autodesk.Civil.Runtime.IParam

        With corridorState.ParamsDouble

            prm = .Add("Slope", SlopeDefault)
            prm.DisplayName = "Lane Slope"
            If (Not prm Is Nothing) Then
                prm.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
            End If
            prm = .Add("DepthPavement1", DepthPavement1Default)
            prm.DisplayName = "Depth of Pavement 1"
            If (Not prm Is Nothing) Then
                prm.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
            End If
            prm = .Add("DepthPavement2", DepthPavement2Default)
            prm.DisplayName = "Depth of Pavement 2"
            If (Not prm Is Nothing) Then
                prm.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
            End If
            prm = .Add("DepthBase", DepthBaseDefault)
            prm.DisplayName = "Depth of Base"
            If (Not prm Is Nothing) Then
                prm.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
            End If
            prm = .Add("DepthSubBase", DepthSubBaseDefault)
            prm.DisplayName = "Depth of SubBase"
            If (Not prm Is Nothing) Then
                prm.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns -1 as a marker when slopeAdjLane is zero or negative. Otherwise it returns
    ''' |slopeAdjLane * lipDeltaX + face - back|, which is never negative, so the marker cannot be
    ''' confused with a real result. Example: slope 0.02, lip 2, face 0.5, back 0.6 gives 0.04 + 0.5
    ''' - 0.6 = -0.06, returned as 0.06.
    ''' </summary>
    Public Function GetFrontCurbHeightFromSlope(slopeAdjLane As Double, lipDeltaX As Double, face As Double, back As Double) As Double
        If slopeAdjLane <= 0 Then
            Return -1

        End If
        Dim hDiff As Double

        Dim DeltaY As Double = (slopeAdjLane * lipDeltaX)
        hDiff = DeltaY + face - back
        Return System.Math.Abs(hDiff)
    End Function
    ''' <summary>
    ''' Holds curb measurements as plain Double fields. Because it is a Structure, assigning it
    ''' copies every field.
    ''' </summary>
    Public Structure CurbDimensions
        Public Lip As Double
        Public FntTyp As Double
        Public FntMin As Double
        Public Bottom As Double
        Public Back As Double
        Public Top As Double
        Public TopDep As Double
        Public Face As Double
        Public Gutter As Double
    End Structure


    ''' <summary>
    ''' Adds one link for each point, in order, closing the ring. Four points give links 0-1, 1-2,
    ''' 2-3 and 3-0. The caller must size LnkAry to the same length as PtAry. If the lengths differ,
    ''' an error is recorded, no links are added, and -1 is returned. Empty arrays add nothing and
    ''' return 0, and a single point gets a link back to itself.
    ''' </summary>
    Public Function ConnectPoints(PtAry() As Point, ByRef LnkAry() As Link, corridorState As Autodesk.Civil.Runtime.CorridorState) As Integer
        If (Not PtAry.Length = LnkAry.Length) Then
            FDOTSAUtilities.RecordError(corridorState, CorridorError.SADefinitionError, "Mismatched point and link arrays ", "PELTELINLaneWithCG")
            Return -1
        End If
        With corridorState.Links
            Dim NbrPoints As Integer = PtAry.Length
            Dim i As Integer = 0
            While i < NbrPoints
                ' The last point links back to point 0, which closes the shape.
                If i = (NbrPoints - 1) Then
                    LnkAry(i) = .Add(PtAry(i), PtAry(0), String.Empty)
                Else

                    LnkAry(i) = .Add(PtAry(i), PtAry(i + 1), String.Empty)
                End If

                i += 1
            End While

        End With
        Return 0
    End Function

#End Region
End Class

' Defines a corridor subassembly for a paved lane, built on SATemplate and the Civil 3D corridor
' API. Each override first calls its base implementation and then adds its own entries to the
' CorridorState parameter collections. The entries are logical targets for lane width and profile,
' typed inputs with the defaults declared below, and output parameters for slope and layer depths.
' ConnectPoints is a helper that joins an ordered point array into a closed ring of links, one
' link per point.
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo

Public Class PELTELINLane
    Inherits SATemplate

    ''' <summary>
    ''' Default values for the parameters registered in GetInputParametersImplement. The integer
    ''' constants go to ParamsLong and the Double constants go to ParamsDouble; the Double constants
    ''' are reused by GetOutputParametersImplement.
    ''' </summary>
    Const SideDefault As Integer = 0
    Const hasSafetyEdgeInsideDefault As Integer = 0
    Const hasSafetyEdgeOutsideDefault As Integer = 0
    Const SuperElevationTypeDefault As Integer = 12
    Const SlopeDefault As Double = -0.02
    Const WidthLaneDefault As Double = 12.0
    Const DepthPavement1Default As Double = 0.125
    Const DepthPavement2Default As Double = 0.5
    Const DepthBaseDefault As Double = 0.667
    Const DepthSubBaseDefault As Double = 1.0
    Const WidthExtensionBaseInsideDefault As Double = 0.000
    Const WidthExtensionBaseOutsideDefault As Double = 0.000

    ''' <summary>
    ''' Default point, link and shape codes. They are instance fields read from CodesSpecific.Codes
    ''' when an object is constructed, not compile-time constants, so they come from whatever that
    ''' table holds at that time.
    ''' </summary>
    Dim CodePointInsideEdgeDefault As String = CodesSpecific.Codes.ETW.Code
    Dim CodePointOutsideEdgeDefault As String = CodesSpecific.Codes.Lane.Code
    Dim CodePointEdgeOfBaseDefault As String = CodesSpecific.Codes.ETWBase.Code
    Dim CodePointEdgeOfPavementDefault As String = CodesSpecific.Codes.EPS.Code

    Dim CodeLinkFinishGradeDefault As String = CodesSpecific.Codes.Top.Code
    Dim CodeLinkSlopeLabelDefault As String = CodesSpecific.Codes.SlopeLabel.Code
    Dim CodeLinkBottomDefault As String = CodesSpecific.Codes.Datum.Code

    Dim CodeShapePavement1Default As String = CodesSpecific.Codes.Pave1.Code
    Dim CodeShapePavement2Default As String = CodesSpecific.Codes.Pave2.Code
    Dim CodeShapeSafetyEdgeDefault As String = CodesSpecific.Codes.Pave3.Code
    Dim CodeShapeBaseDefault As String = CodesSpecific.Codes.Base.Code
    Dim CodeShapeSubBaseDefault As String = CodesSpecific.Codes.SubBase.Code

    Private functionExitCode As Integer

    ''' <summary>
    ''' Adds two logical-name entries after the base class's own entries, using the values 4 and 5
    ''' given here, with display names for the lane width and target profile.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As CorridorState)
        '// Add the base class logical names
        MyBase.GetLogicalNamesImplement(corridorState)
        Dim paramLong As ParamLong
        With corridorState.ParamsLong
            paramLong = .Add("TargetWidth", 4)
            paramLong.DisplayName = "Lane Width"
            paramLong = .Add("TargetProfile", 5)
            paramLong.DisplayName = "Target Profile"
        End With

    End Sub

    ''' <summary>
    ''' Calling the base class first keeps its parameters ahead of this class's. Parameters are then
    ''' grouped by type: integer options, Double geometry and string codes.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState) '// Call the base class

        With corridorState.ParamsLong
            .Add("Side", SideDefault)
            .Add("hasSafetyEdgeInside", hasSafetyEdgeInsideDefault)
            .Add("hasSafetyEdgeOutside", hasSafetyEdgeOutsideDefault)
            .Add("SuperElevationType", SuperElevationTypeDefault)
        End With

        With corridorState.ParamsDouble
            .Add("Slope", SlopeDefault)
            .Add("WidthLane", WidthLaneDefault)
            .Add("DepthPavement1", DepthPavement1Default)
            .Add("DepthPavement2", DepthPavement2Default)
            .Add("DepthBase", DepthBaseDefault)
            .Add("DepthSubBase", DepthSubBaseDefault)
            .Add("WidthExtensionBaseInside", WidthExtensionBaseInsideDefault)
            .Add("WidthExtensionBaseOutside", WidthExtensionBaseOutsideDefault)
        End With

        With corridorState.ParamsString
            .Add("CodePointInsideEdge", CodePointInsideEdgeDefault)
            .Add("CodePointOutsideEdge", CodePointOutsideEdgeDefault)
            .Add("CodePointEdgeOfPavement", CodePointEdgeOfPavementDefault)

            .Add("CodeFinishGrade", CodeLinkFinishGradeDefault)
            .Add("CodePavement1", CodeShapePavement1Default)
            .Add("CodePavement2", CodeShapePavement2Default)
            .Add("CodeSafetyEdge", CodeShapeSafetyEdgeDefault)
            .Add("CodeBase", CodeShapeBaseDefault)
            .Add("CodeSubBase", CodeShapeSubBaseDefault)

            .Add("CodeBottom", CodeLinkBottomDefault)
        End With

    End Sub

    ''' <summary>
    ''' Registers the lane slope and the four layer depths in ParamsDouble with display names. It
    ''' casts the value 2 to ParamAccessType and assigns it as each parameter's access type.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(corridorState As CorridorState)
        '// Call the base output parameters
        MyBase.GetOutputParametersImplement(corridorState)

        Dim param As IParam
        With corridorState.ParamsDouble
            param = .Add("Slope", SlopeDefault)
            param.DisplayName = "Lane Slope"
            If param IsNot Nothing Then param.Access = CType(2, ParamAccessType)
            param = .Add("DepthPavement1", DepthPavement1Default)
            param.DisplayName = "Depth of Pavement 1"
            If param IsNot Nothing Then param.Access = CType(2, ParamAccessType)
            param = .Add("DepthPavement2", DepthPavement2Default)
            param.DisplayName = "Depth of Pavement 2"
            If param IsNot Nothing Then param.Access = CType(2, ParamAccessType)
            param = .Add("DepthBase", DepthBaseDefault)
            param.DisplayName = "Depth of Base"
            If param IsNot Nothing Then param.Access = CType(2, ParamAccessType)
            param = .Add("DepthSubBase", DepthSubBaseDefault)
            param.DisplayName = "Depth of SubBase"
            If param IsNot Nothing Then param.Access = CType(2, ParamAccessType)
        End With

    End Sub

    ''' <summary>
    ''' Fills LnkAry so that link i joins point i to point i+1, and the last link joins the last
    ''' point back to the first. The result is a closed outline. Returns 0 on success and -1 if the
    ''' arrays differ in length.
    ''' </summary>
    Function ConnectPoints(ByVal PtAry() As DatabaseServices.Point, ByRef LnkAry() As DatabaseServices.Link, ByVal corridorState As CorridorState) As Integer

        ' Both arrays must be the same length, because each point starts exactly one link. On a
        ' mismatch an error is recorded, no links are added, and -1 is returned.
        If Not PtAry.Length = LnkAry.Length Then
            'error, array lengths don't match
            FDOTSAUtilities.RecordError(corridorState, CType(&H80040001, CorridorError), "Mismatched point and link arrays ", "PELTELINLaneWithCG")
            Return -1
        End If
        Dim lnks As DatabaseServices.LinkCollection = corridorState.Links
        Dim count As Integer = PtAry.Length
        Dim cnt As Integer = 0
        ' Worked example with 4 points: the links are 0-1, 1-2, 2-3 and 3-0. With empty arrays the
        ' loop never runs and 0 is returned. With a single point, one link joins point 0 to
        ' itself.
        Do While cnt < count
            ' The last index wraps around to point 0, which closes the ring.
            If cnt = count - 1 Then
                LnkAry(cnt) = lnks.Add(PtAry(cnt), PtAry(0), String.Empty)
            Else
                LnkAry(cnt) = lnks.Add(PtAry(cnt), PtAry(cnt + 1), String.Empty)
            End If
            cnt += 1
        Loop
        Return 0

    End Function
End Class

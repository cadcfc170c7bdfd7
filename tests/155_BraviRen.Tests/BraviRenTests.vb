Imports Xunit

''' <summary>BraviRen (one side of a shoulder with its pavement, base and subbase) through acad's SUBASSEMBLY runner.</summary>
Public Class BraviRenTests
    Private Const Dll As String = "BraviRen.dll"
    Private Const Cls As String = "BraviRen.BraviRen"
    Private Shared ReadOnly NoDrawing As String() = {}
    ' Corridor along CL (east) whose right outside lane is superelevated at 4%; the shoulder's outside edge a line
    ' 20 right of CL.
    Private Shared ReadOnly Drawing As String() = {"ALIGNMENT CL 0,0 1000,0 0 RightOutLaneCrossSlope=0.04",
                                                  "LAYER Make EDGE", "LINE 0,-20 1000,-20", ""}

    Private Shared Sub AssertPoint(ByVal s As SubassemblyRun.StationResult, ByVal i As Integer, ByVal offset As Double, ByVal elevation As Double)
        Assert.Equal(offset, s.Points(i).Offset, 4)
        Assert.Equal(elevation, s.Points(i).Elevation, 4)
    End Sub

    <Fact>
    Public Sub LaneEdgeShoulderWithStackedLayers()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        Assert.Empty(s.Errors)
        ' Lane break, breakover at 6, outside edge at 12; a -2% lane gives -6% on both segments, so one Top link spans them.
        AssertPoint(s, 0, 0, 0)
        AssertPoint(s, 1, 6, -0.36)
        AssertPoint(s, 2, 12, -0.72)
        Assert.Equal("ESUnpaved", s.Points(2).Codes)
        Assert.Equal({0, 2}, s.Links(0).Points)
        Assert.Equal("Top", s.Links(0).Codes)
        Assert.Equal({"Pave1", "Pave2", "Base", "SubBase"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        ' Pave1: 5 ft paved at -6%, 0.125 deep; its edge carries EPS.
        Assert.Contains(s.Points, Function(p) p.Codes = "EPS" AndAlso Math.Abs(p.Offset - 5) < 0.0001 AndAlso Math.Abs(p.Elevation + 0.3) < 0.0001)
        Assert.Contains(s.Points, Function(p) Math.Abs(p.Offset - 5) < 0.0001 AndAlso Math.Abs(p.Elevation + 0.425) < 0.0001)
        ' Only the lowest layer's bottom is the datum.
        Assert.Single(s.Links, Function(l) l.Codes.Split(","c).Contains("Datum"))
        Assert.Equal(-0.02, s.Output("AdjLaneSlope"), 4)
        Assert.Equal(0.125, s.Output("DepthPavement1"), 4)
    End Sub

    <Fact>
    Public Sub OutsideEdgeInsertionOnTheLeftWalksTowardTheLane()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionPoint 1", "param Side 1", "param BreakoverLocation 4").First
        Assert.Empty(s.Errors)
        ' A -2% lane gives +5% on both segments, walked from the outside edge; breakover 4 from the lane side.
        AssertPoint(s, 1, -8, 0.4)
        AssertPoint(s, 2, -12, 0.6)
        Assert.Equal(4, s.Shapes.Count)
    End Sub

    <Fact>
    Public Sub NoPavedWidthMakesSodLinksOnlyAndNoLayers()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param ShoulderPavementWidth 0", "param AdjLaneSlope 0.07").First
        Assert.Empty(s.Shapes)
        Assert.Equal(3, s.Points.Count)
        ' 7% lane: +2% front, -2% back, so two Top and Sod links break at the breakover.
        AssertPoint(s, 1, 6, 0.12)
        AssertPoint(s, 2, 12, 0)
        Assert.Equal({"Top,Sod", "Top,Sod"}, s.Links.Select(Function(l) l.Codes).ToArray())
    End Sub

    <Fact>
    Public Sub RampShoulderAtNinePercentAndOutsideEdgeAtMinusNineAndAHalfBreakOver()
        ' Ramp table, 9% lane: +2% front, -2% back.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param ShoulderPavementWidth 0", "param MedianShoulder 1", "param AdjLaneSlope 0.09").First
        AssertPoint(s, 1, 6, 0.12)
        AssertPoint(s, 2, 12, 0)
        ' Outside-edge origin, -9.5% lane: +2.5% back walked from the edge, then -2.5% front.
        s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param ShoulderPavementWidth 0", "param InsertionPoint 1", "param AdjLaneSlope -0.095").First
        AssertPoint(s, 1, 6, 0.15)
        AssertPoint(s, 2, 12, 0)
    End Sub

    <Fact>
    Public Sub SteppedBaseAndWidePavementKeepTheirLayerCodes()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param ShoulderPavementWidth 8", "param ShapeCodePavement1 Mill").First
        Assert.Equal("Mill,Pave1", s.Shapes(0).Codes)
        s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsideExtension 2").First
        Assert.DoesNotContain(s.Points, Function(p) p.Codes = "0")
        ' Outside-edge origin: EPS only on the pavement edge; the base shape's top link is coded Base.
        s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionPoint 1", "param InsideExtension 2").First
        Assert.Single(s.Points, Function(p) p.Codes = "EPS")
        Assert.Equal("Base", s.Links(s.Shapes.Single(Function(x) x.Codes = "Base").Points(0)).Codes)
    End Sub

    <Fact>
    Public Sub TargetsAndSuperelevationSetTheShoulderInCorridorMode()
        ' Origin 12 right of CL, outside edge at 20: an 8 ft shoulder; the 4% superelevated lane gives -3%.
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, "mode corridor", "alignment CL", "station 100", "offset 12", "elevation 100",
                                   "offsettarget ShoulderOutsideEdgeTarget EDGE").First
        Assert.Empty(s.Errors)
        AssertPoint(s, 1, 6, -0.18)
        AssertPoint(s, 2, 8, -0.24)
        Assert.Equal(0.04, s.Output("AdjLaneSlope"), 4)
    End Sub

    <Fact>
    Public Sub LeftShoulderTakesTheLeftOutsideShoulderSuperelevation()
        Dim s = SubassemblyRun.Run(Dll, Cls, {"ALIGNMENT CL 0,0 1000,0 0 LeftOutShoulderCrossSlope=0.04"}, "mode corridor", "alignment CL", "station 100",
                                   "offset -12", "elevation 100", "param Side 1", "param SuperelevationType 6").First
        Assert.Empty(s.Errors)
        Assert.Equal(0.04, s.Output("AdjLaneSlope"), 4)
    End Sub

    <Fact>
    Public Sub OutsideEdgeTargetInsideThePavementIsCaughtAfterTheTargets()
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, "mode corridor", "alignment CL", "station 100", "offset 16", "elevation 100",
                                   "offsettarget ShoulderOutsideEdgeTarget EDGE").First
        Assert.Empty(s.Points)
        Assert.Equal("Error SubassemblyError: Paved shoulder width must be less than full shoulder width (BraviRen)", Assert.Single(s.Errors))
    End Sub

    <Theory>
    <InlineData("DepthPavement1", "-1", "Pavement1 depth must be => zero")>
    <InlineData("ShoulderPavementWidth", "13", "Paved shoulder width must be less than full shoulder width")>
    <InlineData("BreakoverLocation", "13", "Shoulder breakover location must be => 0 and less than the full shoulder width")>
    <InlineData("InsideExtension", "6", "Inside base extension must be < Paved shoulder width")>
    <InlineData("DepthBase", "0", "Subbase requires existance of base material (base depth > 0)")>
    Public Sub BadInputsRecordAnErrorAndDrawNothing(ByVal name As String, ByVal value As String, ByVal message As String)
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param " & name & " " & value).First
        Assert.Empty(s.Points)
        Assert.Equal("Error SubassemblyError: " & message & " (BraviRen)", Assert.Single(s.Errors))
    End Sub
End Class

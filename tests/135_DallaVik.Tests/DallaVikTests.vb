Imports Xunit

''' <summary>CurbGutterFixed and DallaVikTypeRA (curb and gutter with base) through acad's SUBASSEMBLY runner.</summary>
Public Class DallaVikTests
    Private Const Dll As String = "DallaVik.dll"
    Private Const Fixed As String = "DallaVik.CurbGutterFixed"
    Private Const TypeRA As String = "DallaVik.DallaVikTypeRA"
    Private Shared ReadOnly NoDrawing As String() = {}

    ' Corridor along CL (east) whose right outside lane is superelevated at 4%; a drop-curb trigger line 10 right of CL.
    Private Shared ReadOnly Drawing As String() = {"ALIGNMENT CL 0,0 1000,0 0 RightOutLaneCrossSlope=0.04",
                                                  "LAYER Make DROP", "LINE 0,-10 1000,-10", ""}

    Private Shared Function InCorridor(ParamArray more As String()) As String()
        Return {"mode corridor", "alignment CL", "station 100", "elevation 100"}.Concat(more).ToArray()
    End Function

    Private Shared Sub AssertPoint(ByVal s As SubassemblyRun.StationResult, ByVal i As Integer, ByVal offset As Double, ByVal elevation As Double)
        Assert.Equal(offset, s.Points(i).Offset, 4)
        Assert.Equal(elevation, s.Points(i).Elevation, 4)
    End Sub

    <Fact>
    Public Sub FixedTypeACurbAndGutterWithBase()
        Dim s = SubassemblyRun.Run(Dll, Fixed, NoDrawing).First
        Assert.Empty(s.Errors)
        Assert.Equal(6 + 3, s.Points.Count)
        Assert.Equal(6 + 4, s.Links.Count)
        Assert.Equal({"Curb", "Base"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        ' Type A: 0.5 front, 1.3333 bottom falling 2%, back 0.9167 above the outside bottom, 0.75 top.
        AssertPoint(s, 0, 0, 0)
        Assert.Equal("Flange", s.Points(0).Codes)
        AssertPoint(s, 1, 0, -0.5)
        AssertPoint(s, 2, 4.0 / 3, -0.5 - 0.02 * 4 / 3)
        AssertPoint(s, 3, 4.0 / 3, -0.5 - 0.02 * 4 / 3 + 11.0 / 12)
        Assert.Equal("BackCurb", s.Points(3).Codes)
        AssertPoint(s, 4, 4.0 / 3 - 0.75, -0.5 - 0.02 * 4 / 3 + 11.0 / 12 - 0.25)
        ' The base hangs 0.667 under the curb bottom and reaches 0.333 past it; only its bottom is the datum.
        AssertPoint(s, 7, 4.0 / 3 + 0.333, -0.5 - 0.02 * (4.0 / 3 + 0.333) - 0.667)
        Assert.Equal("", s.Links(1).Codes)
        Assert.Equal("Datum", s.Links(8).Codes)
        Assert.Equal(-0.02, s.Output("Slope"), 4)
    End Sub

    <Fact>
    Public Sub FixedWithoutBaseMirroredPutsTheDatumOnTheCurbBottom()
        Dim s = SubassemblyRun.Run(Dll, Fixed, NoDrawing, "param BaseDepth 0", "param Side 1", "param CurbType 2").First
        Assert.Equal(6, s.Points.Count)
        Assert.Single(s.Shapes)
        ' Type D: 2 ft bottom, back 1 above it.
        AssertPoint(s, 2, -2, -0.625 - 0.04)
        AssertPoint(s, 3, -2, -0.625 - 0.04 + 1)
        Assert.Equal("Datum", s.Links(1).Codes)
    End Sub

    <Fact>
    Public Sub FixedDropCurbTriggerMakesTheCurbFlush()
        Dim normal = SubassemblyRun.Run(Dll, Fixed, Drawing, InCorridor()).First
        AssertPoint(normal, 3, 4.0 / 3, -0.5 - 0.02 * 4 / 3 + 11.0 / 12)
        ' Type A becomes flush A: back only 0.5 above the bottom.
        Dim dropped = SubassemblyRun.Run(Dll, Fixed, Drawing, InCorridor("offsettarget DropCurbTrigger DROP")).First
        Assert.Empty(dropped.Errors)
        AssertPoint(dropped, 3, 4.0 / 3, -0.5 - 0.02 * 4 / 3 + 0.5)
    End Sub

    <Fact>
    Public Sub FixedRisingSuperelevationMakesTheFrontAGutter()
        ' 4% rising: |0.04 × 0.5833 + 0.4167 − 0.9167| is under the 0.5 minimum front, which holds; the flow line
        ' follows the lane slope out from the lip.
        Dim s = SubassemblyRun.Run(Dll, Fixed, Drawing, InCorridor("param SuperElevationType 4")).First
        Assert.Empty(s.Errors)
        AssertPoint(s, 1, 0, -0.5)
        AssertPoint(s, 2, 4.0 / 3, -0.5 + 0.04 * 4 / 3)
        ' Here the flow line, face and back are made in that order (points 3, 4, 5).
        AssertPoint(s, 3, 7.0 / 12, 0.04 * 7 / 12)
        Assert.Equal("Flowline_Gutter", s.Points(3).Codes)
        AssertPoint(s, 5, 4.0 / 3, 0.04 * 7 / 12 + 5.0 / 12)
    End Sub

    <Fact>
    Public Sub FixedUndefinedSuperelevationKeepsTheSlopeInput()
        Dim s = SubassemblyRun.Run(Dll, Fixed, Drawing, InCorridor("param SuperElevationType 8", "param Slope -0.03")).First
        AssertPoint(s, 2, 4.0 / 3, -0.5 - 0.03 * 4 / 3)
    End Sub

    <Fact>
    Public Sub TypeRACurbAndGutterWithBase()
        Dim s = SubassemblyRun.Run(Dll, TypeRA, NoDrawing).First
        Assert.Empty(s.Errors)
        Assert.Equal(6 + 5, s.Points.Count)
        Assert.Equal(6 + 5, s.Links.Count)
        Assert.Equal({"Curb", "Base"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        ' Lip, inside bottom, outside bottom, back, face, flow line (points in that order).
        AssertPoint(s, 1, -0.001, -0.75)
        AssertPoint(s, 2, 2.249, -0.75)
        AssertPoint(s, 3, 2.248, 0.25)
        AssertPoint(s, 4, 1.498, 0.1667)
        AssertPoint(s, 5, 1.497, 0)
        AssertPoint(s, 8, 2.582, -0.75)
        AssertPoint(s, 9, 2.583, -1.417)
        Assert.Equal("Datum", s.Links(1).Codes)
        Assert.Equal(0.0, s.Output("AdjLaneSlope"), 4)
    End Sub

    <Fact>
    Public Sub TypeRABackInsertionMirroredBySideWithoutBase()
        Dim s = SubassemblyRun.Run(Dll, TypeRA, NoDrawing, "param InsertionPoint 1", "param Side 1", "param BaseDepth 0").First
        Assert.Equal(6, s.Points.Count)
        Assert.Single(s.Shapes)
        AssertPoint(s, 0, 0, 0)
        AssertPoint(s, 1, 0.001, -1)
        AssertPoint(s, 2, -2.249, -1)
        AssertPoint(s, 3, -2.248, -0.25)
        AssertPoint(s, 4, -0.749, -0.25)
        Assert.Equal("Datum", s.Links(4).Codes)
    End Sub

    <Fact>
    Public Sub TypeRATakesTheSlopeFromSuperelevationOutsideLayout()
        Dim layout = SubassemblyRun.Run(Dll, TypeRA, NoDrawing, "param SuperElevationType 4").First
        AssertPoint(layout, 2, 2.249, -0.75)
        Dim s = SubassemblyRun.Run(Dll, TypeRA, Drawing, InCorridor("param SuperElevationType 4")).First
        Dim a = Math.Atan(0.04)
        AssertPoint(s, 2, -0.001 + 2.25 * Math.Cos(a), -0.75 + 2.25 * Math.Sin(a))
        Assert.Equal(0.04, s.Output("AdjLaneSlope"), 4)
    End Sub
End Class

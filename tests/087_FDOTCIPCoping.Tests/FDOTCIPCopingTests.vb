Imports Xunit

''' <summary>FDOTCIPCoping (cast-in-place coping) through acad's SUBASSEMBLY runner.</summary>
Public Class FDOTCIPCopingTests
    Private Const Dll As String = "FDOTCIPCoping.dll"
    Private Const Cls As String = "FDOTCIPCoping.FDOTCIPCoping"
    Private Shared ReadOnly NoDrawing As String() = {}

    ''' <summary>
    ''' The count is checked first so a missing point fails clearly rather than by index; values are
    ''' compared to 4 decimal places.
    ''' </summary>
    Private Shared Sub AssertPoints(ByVal s As SubassemblyRun.StationResult, ByVal expected As Double(,))
        Assert.Equal(expected.GetLength(0), s.Points.Count)
        For i As Integer = 0 To expected.GetLength(0) - 1
            Assert.Equal(expected(i, 0), s.Points(i).Offset, 4)
            Assert.Equal(expected(i, 1), s.Points(i).Elevation, 4)
        Next
    End Sub

    <Fact>
    Public Sub UprightCopingIsOneClosedSevenPointShape()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        ' The outline runs from -0.25 to 0.75 across (width 1.0) and from 0.75 down to -1.25
        ' (height 2.0).
        AssertPoints(s, {{0, 0}, {-0.25, 0}, {-0.25, 0.75}, {0.75, 0.75}, {0.75, -1.25}, {0.3125, -1.25}, {0.3125, 0}})
        Assert.Equal(7, s.Links.Count)
        ' The last link runs from point 6 back to point 0, closing the outline.
        Assert.Equal({6, 0}, s.Links(6).Points)
        Assert.Single(s.Shapes)
        Assert.Equal({0, 1, 2, 3, 4, 5, 6}, s.Shapes(0).Points)
        Assert.Equal("PrecastCoping", s.Shapes(0).Codes)
        Assert.Equal("Coping,Top", s.Links(5).Codes)
        Assert.Equal(0.75, s.Output("KeyCover"), 4)
        Assert.Equal(0.5, s.Output("WallThickness"), 4)
    End Sub

    <Fact>
    Public Sub InvertedCopingHangsFromTheOriginAndSideMirrorsIt()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionLocation 1").First
        ' The inverted shape keeps width 1 and depth 2, but now lies at and below the origin.
        AssertPoints(s, {{0, 0}, {1, 0}, {1, -2}, {0.8125, -2}, {0.8125, -0.75}, {0.5, -0.75}, {0, -0.75}})
        Assert.Equal("Coping,Top", s.Links(0).Codes)
        Assert.Equal("Coping", s.Links(5).Codes)
        Dim m = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionLocation 1", "param Side 1").First
        ' Side 1 negates every offset and leaves elevations unchanged.
        AssertPoints(m, {{0, 0}, {-1, 0}, {-1, -2}, {-0.8125, -2}, {-0.8125, -0.75}, {-0.5, -0.75}, {0, -0.75}})
    End Sub

    <Fact>
    Public Sub TopFollowsTheCopingElevationTargetInCorridorMode()
        Dim r = SubassemblyRun.Run(Dll, Cls, {"ALIGNMENT CL 0,0 1000,0", "LAYER Make COPING", "LINE 0,3,12.5 1000,3,12.5", ""},
                                   "mode corridor", "alignment CL", "station 250", "elevation 10",
                                   "elevationtarget TopCopingControlElevation COPING")
        Dim s = r.First
        ' The target line is at 12.5 and the profile at 10, so the top is 12.5 - 10 = 2.5 above
        ' the origin.
        Assert.Equal(2.5, s.Points(0).Elevation, 4)
        Assert.Equal(2.5, s.Points(1).Elevation, 4)
        Assert.Equal(1.25, s.Points(4).Elevation, 4)
    End Sub

    <Fact>
    Public Sub AnAssemblyFixedOnAnOffsetAlignmentMeasuresFromItsFixedElevation()
        ' The origin is the offset alignment's elevation plus the fixed 2: the target is 0.5 above it.
        Dim s = SubassemblyRun.Run(Dll, Cls, {"ALIGNMENT CL 0,0 1000,0", "LAYER Make COPING", "LINE 0,3,12.5 1000,3,12.5", ""},
                                   "mode corridor", "alignment CL", "station 250", "elevation 10", "fixed 1 2",
                                   "elevationtarget TopCopingControlElevation COPING").First
        ' Origin is 10 + 2 = 12, so the 12.5 target is 0.5 above it.
        Assert.Equal(0.5, s.Points(0).Elevation, 4)
    End Sub

    <Fact>
    Public Sub BadDimensionsAreAllReportedAndNothingIsDrawn()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param CopingHeight 0", "param WallGap 0").First
        Assert.Empty(s.Points)
        Assert.Empty(s.Shapes)
        Assert.Contains("Error Error: Coping height must be larger than zero (FDOTCIPCoping)", s.Errors)
        Assert.Contains("Error Warning: Key cover must be less than coping height (FDOTCIPCoping)", s.Errors)
        Assert.Contains("Error Error: Wall gap may not be negative (FDOTCIPCoping)", s.Errors)
        ' Every error is reported before the StopCalculation line, which comes last.
        Assert.Equal("Error StopCalculation: Invalid input parameters detected (FDOTCIPCoping)", s.Errors.Last())
    End Sub

    <Fact>
    Public Sub WallWiderThanCopingAndGapsIsRefused()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param WallThickness 1.2").First
        Assert.Empty(s.Points)
        ' Exactly these two messages, in this order: the width warning, then the stop.
        Assert.Equal({"Error Warning: Wall thickness must be less than coping width + 2x wallgap (FDOTCIPCoping)",
                      "Error StopCalculation: Invalid input parameters detected (FDOTCIPCoping)"}, s.Errors)
    End Sub
End Class

Imports Xunit

''' <summary>PELTELINSidewalk through acad's SUBASSEMBLY runner.</summary>
Public Class PELTELINSidewalkTests
    Private Const Cls As String = "BrataVan.PELTELINSidewalk"
    ' Front of sidewalk 4 right of CL (layer FSWK, elevation 100.3), back 10 right (layer BSWK).
    Private Shared ReadOnly Drawing As String() = {"ALIGNMENT CL 0,0 1000,0",
        "LAYER Make FSWK", "LINE 0,-4,100.3 1000,-4,100.3", "",
        "LAYER Make BSWK", "LINE 0,-10 1000,-10", ""}

    <Fact>
    Public Sub SidewalkBetweenItsSlopes()
        ' Every top point rises at the default 0.02 slope: 3 × 0.02 = 0.06, 8 × 0.02 = 0.16, 10 ×
        ' 0.02 = 0.2; point 5 lies 0.33 below point 2.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        Assert.Equal(6, s.Points.Count)
        Assert.Equal(6, s.Links.Count)
        Assert.Equal({"Sidewalk"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        AssertPoint(s, 1, 3, 0.06)
        AssertPoint(s, 2, 8, 0.16)
        AssertPoint(s, 3, 10, 0.2)
        AssertPoint(s, 5, 8, -0.17)
        Assert.Equal("SidewalkIn", s.Points(1).Codes)
        Assert.Equal("Sod,Top,Datum", s.Links(0).Codes)
        Assert.Equal("Top,Sidewalk", s.Links(1).Codes)
    End Sub

    <Fact>
    Public Sub RailOnTheLeft()
        ' Side 1 mirrors the sidewalk to negative offsets; the rail adds eight points and a second
        ' shape.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param DrawRail 1", "param Side 1").First
        Assert.Equal(14, s.Points.Count)
        Assert.Equal({"Sidewalk", "Rail"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        AssertPoint(s, 2, -8, 0.16)
        ' Rail post 0.375 in from the back of the sidewalk, 3.5 high.
        Assert.Equal("Rail", s.Points(9).Codes)
        Assert.Equal(-7.625, s.Points(9).Offset, 4)
        Assert.Equal(s.Points(11).Elevation + 3.5, s.Points(12).Elevation, 4)
    End Sub

    <Fact>
    Public Sub OffsetTargetsSetTheWidthsAndTheProfileTheSlope()
        ' The front target at 4 gives 4 × 0.02 = 0.08, and the back target at 10 then gives 0.08 +
        ' 6 × 0.02 = 0.2.
        Dim both = SubassemblyRun.Run(Dll, Cls, Drawing, Corridor(200, "offsettarget FSWKOffsetTarget FSWK", "offsettarget BSWKOffsetTarget BSWK")).First
        AssertPoint(both, 1, 4, 0.08)
        AssertPoint(both, 2, 10, 0.2)
        ' With only the back target, the 5 ft layout width is measured back from 10, which puts
        ' the front at 5.
        Dim back = SubassemblyRun.Run(Dll, Cls, Drawing, Corridor(200, "offsettarget BSWKOffsetTarget BSWK")).First
        Assert.Equal(5.0, back.Points(1).Offset, 4)
        ' An elevation target alone leaves the layout offsets of 3 and 8 unchanged.
        Dim profile = SubassemblyRun.Run(Dll, Cls, Drawing, Corridor(200, "elevationtarget FSWKProfileTarget FSWK")).First
        ' The front of the sidewalk meets the front profile target (0.3 above the origin).
        AssertPoint(profile, 1, 3, 0.3)
        ' The back profile target (0.3 above the origin) is met by the back of the sidewalk.
        Dim backProfile = SubassemblyRun.Run(Dll, Cls, Drawing, Corridor(200, "elevationtarget BSWKProfileTarget FSWK")).First
        AssertPoint(backProfile, 2, 8, 0.3)
    End Sub

    <Fact>
    Public Sub TargetsOnTheOtherSideAreReported()
        ' A missing offset target gives only a warning, and the layout width of 3, mirrored to −3,
        ' is used.
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, Corridor(200, "param Side 1", "offsettarget FSWKOffsetTarget FSWK")).First
        Assert.Contains("Warning TargetsFailed: Target object not found (FSWKOffsetTarget). (PELTELIN Sidewalk Subassembly)", s.Errors)
        Assert.Equal(-3.0, s.Points(1).Offset, 4)
        ' A missing elevation target is an error instead, and the sidewalk draws no points.
        Dim p = SubassemblyRun.Run(Dll, Cls, Drawing, Corridor(200, "param Side 1", "elevationtarget FSWKProfileTarget FSWK")).First
        Assert.Empty(p.Points)
        Assert.Equal({"Error -2147221488: Unable to Compute Elevation Target (FSWKProfileTarget). (PELTELIN Sidewalk Subassembly)"}, p.Errors)
    End Sub
End Class

Imports Xunit

''' <summary>The three driveway slabs through acad's SUBASSEMBLY runner.</summary>
Public Class BelteVexSlabTests
    ' Slab target: a 3D line on layer SLAB 12 right of CL at elevation 101; a flat ground surface EG at 99.
    Private Shared ReadOnly Drawing As String() = {"ALIGNMENT CL 0,0 1000,0", "LAYER Make SLAB", "LINE 0,-12,101 1000,-12,101", "", "SURFACE EG 99"}

    <Fact>
    Public Sub Slab1InLayoutIsSizedByTheDrivewayType()
        ' Without a drawing or corridor lines the run is a layout, where the default driveway type
        ' gives a 7 ft slab; point 1 rises 0.553 from the origin, point 2 sits 0.5 below it, and
        ' point 3 is 0.5 under the origin.
        Dim s = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab1", NoDrawing).First
        AssertPoint(s, 1, 7, 0.553)
        AssertPoint(s, 2, 7, 0.053)
        AssertPoint(s, 3, 0, -0.5)
        Assert.Equal("Top,DrivewaySlopeLabel", s.Links(0).Codes)
        Assert.Equal({"Driveway"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        ' Driveway type 8 widens the slab to 10 ft and raises point 1 to 0.63, and Side 1 mirrors
        ' the offset to -10.
        Dim t = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab1", NoDrawing, "param DrivewayType 8", "param Side 1").First
        AssertPoint(t, 1, -10, 0.63)
    End Sub

    <Fact>
    Public Sub Slab1InTheCorridorReachesItsTargets()
        ' The SLAB line lies 12 right at elevation 101, so with both targets point 1 is at offset
        ' 12 and 1 above the origin's 100, and point 2 keeps the 0.5 drop.
        Dim s = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab1", Drawing,
                                   Corridor(300, "offsettarget Slab1OffsetTarget SLAB", "elevationtarget Slab1ElevationTarget SLAB")).First
        AssertPoint(s, 1, 12, 1)
        AssertPoint(s, 2, 12, 0.5)
        ' In a corridor with no targets Slab1 draws no points at all, unlike in layout.
        Dim none = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab1", Drawing, Corridor(300)).First
        Assert.Empty(none.Points)
    End Sub

    <Fact>
    Public Sub Slab2WidthFromItsOffsetTarget()
        ' The 6 ft layout width at the default 0.02 slope gives 6 × 0.02 = 0.12; at the 12 ft
        ' target it is 12 × 0.02 = 0.24, with point 2 at 0.24 − 0.5 = −0.26, and a 0.05 slope
        ' gives 12 × 0.05 = 0.6.
        Dim layout = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab2", NoDrawing).First
        AssertPoint(layout, 1, 6, 0.12)
        Dim s = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab2", Drawing, Corridor(300, "offsettarget Slab2OffsetTarget SLAB")).First
        AssertPoint(s, 1, 12, 0.24)
        AssertPoint(s, 2, 12, -0.26)
        Dim steeper = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab2", Drawing, Corridor(300, "param DrivewayPad2Slope 0.05", "offsettarget Slab2OffsetTarget SLAB")).First
        AssertPoint(steeper, 1, 12, 0.6)
        ' Side 1 puts the slab left of CL while the SLAB line is on the right, so nothing is
        ' drawn.
        Dim wrongSide = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab2", Drawing, Corridor(300, "param Side 1", "offsettarget Slab2OffsetTarget SLAB")).First
        Assert.Empty(wrongSide.Points)
    End Sub

    <Fact>
    Public Sub Slab3TiesDownToTheSurfaceWithinTheTolerance()
        Dim s = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab3", Drawing,
                                   Corridor(300, "offsettarget Slab3Trigger SLAB", "surface DrivewayTiedown EG")).First
        ' Falling 0.04 a foot from 100 it meets the ground at 99 after 25 ft.
        AssertPoint(s, 1, 25, -1)
        ' A tolerance of 10 stops the tie-down at 10 ft before it reaches the ground: 10 × −0.04 =
        ' −0.4.
        Dim limited = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab3", Drawing,
                                         Corridor(300, "param DrivewayPad3Tolerance 10", "offsettarget Slab3Trigger SLAB", "surface DrivewayTiedown EG")).First
        AssertPoint(limited, 1, 10, -0.4)
        ' With a slope of +0.04 the slab climbs away from the ground at 99, so the tie-down finds
        ' no ground and no points come back.
        Dim noGround = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab3", Drawing,
                                          Corridor(300, "param DrivewayPad3Slope 0.04", "offsettarget Slab3Trigger SLAB", "surface DrivewayTiedown EG")).First
        Assert.Empty(noGround.Points)
        ' In layout the slab is 6 ft at the falling 0.04 slope: 6 × −0.04 = −0.24.
        Dim layout = SubassemblyRun.Run(Dll, "BrataVan.BelteVexSlab3", NoDrawing).First
        AssertPoint(layout, 1, 6, -0.24)
    End Sub
End Class

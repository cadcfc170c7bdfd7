Imports Xunit

''' <summary>DalneVo (barrier wall with curb and gutter on a slab, one closed shape) through acad's SUBASSEMBLY runner.</summary>
Public Class DalneVoTests
    Private Const Dll As String = "DalneVo.dll"
    Private Const Cls As String = "DalneVo.DalneVo"
    Private Shared ReadOnly NoDrawing As String() = {}

    <Fact>
    Public Sub GutterBarrierAndSlabAsOneClosedShape()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        Assert.Empty(s.Errors)
        Assert.Equal(11, s.Points.Count)
        Assert.Equal(11, s.Links.Count)
        Assert.Single(s.Shapes)
        Assert.Equal(11, s.Shapes(0).Points.Length)
        Assert.Equal("Barrier", s.Shapes(0).Codes)
        ' 2.5 ft gutter at 2%, then the barrier; the slab (index 3: 6 ft) ends at 6 ft, 1 ft deep.
        Assert.Equal(2.5, s.Points(1).Offset, 4)
        Assert.Equal(0.05, s.Points(1).Elevation, 4)
        Assert.Equal(6.0, s.Points(7).Offset, 4)
        Assert.Equal(-0.95, s.Points(8).Elevation, 4)
        ' A rising slope drops the slab's inside corner a full slab depth below the origin.
        Assert.Equal(-1.0, s.Points(10).Elevation, 4)
        Assert.Equal("Barrier,Top", s.Links(0).Codes)
        Assert.Equal("Datum", s.Links(8).Codes)
    End Sub

    <Fact>
    Public Sub BikeLaneCustomWidthAndOtherInsertionMirroredBySide()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param HasBikeLane 1", "param SlabWidthIndex 0", "param CustomSlabWidth 5",
                                   "param InsertionPoint 1", "param Side 1", "param Slope -0.02").First
        Assert.Empty(s.Errors)
        ' Slab part behind the barrier: 5 - 1.5 - 1.25; the 1.5 ft gutter is the last, falling 2%.
        Assert.Equal(-2.25, s.Points(1).Offset, 4)
        Assert.Equal(-5.0, s.Points(7).Offset, 4)
        Assert.Equal(-0.03, s.Points(7).Elevation, 4)
        Assert.Equal(-1.03, s.Points(8).Elevation, 4)
    End Sub

    <Theory>
    <InlineData("0", "3.5")>
    <InlineData("9", "6")>
    Public Sub SlabNarrowerThanGutterAndBarrierIsASliverFailure(ByVal index As String, ByVal custom As String)
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param SlabWidthIndex " & index, "param CustomSlabWidth " & custom).First
        Assert.Empty(s.Points)
        Assert.Equal("Error Error: Slab Width is less than the width of the gutter and barrier (DalneVo)", Assert.Single(s.Errors))
    End Sub
End Class

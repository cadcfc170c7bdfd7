Imports Xunit

''' <summary>ZenveTix (bridge deck edge: roadway, slab, coping and barrier) through acad's SUBASSEMBLY runner.</summary>
Public Class ZenveTixTests
    Private Const Dll As String = "ZenveTix.dll"
    Private Const Cls As String = "ZenveTix.ZenveTix"
    Private Shared ReadOnly NoDrawing As String() = {}

    <Fact>
    Public Sub RoadwayInsertionDrawsFourShapesSharingTheDeckCorner()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param KeyDepth 2").First
        Assert.Equal(18, s.Points.Count)
        Assert.Equal(22, s.Links.Count)
        Assert.Equal({"Pave", "CIPCoping", "Slab", "Barrier"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        ' Deck corner: the lane slope over the 42-inch barrier's slab width.
        Assert.Equal(6.5833, s.Points(1).Offset, 4)
        Assert.Equal(-0.1317, s.Points(1).Elevation, 4)
        Assert.Equal("Pave,Barrier,CIPCoping", s.Points(1).Codes)
        ' Every shape but the slab closes through the corner point 1.
        For Each shape In {s.Shapes(0), s.Shapes(1), s.Shapes(3)}
            Assert.Contains(shape.Points, Function(l) s.Links(l).Points.Contains(1))
        Next
        ' Key below the coping by KeyDepth; barrier top 3.5 above the corner.
        Assert.Equal(s.Points(6).Elevation - 2, s.Points(7).Elevation, 4)
        Assert.Equal(-0.1317 + 3.5, s.Points(13).Elevation, 4)
    End Sub

    <Fact>
    Public Sub BarrierHeightZeroUsesTheLowBarrierAndNarrowSlab()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param BarrierHeight 0", "param AdjLaneSlope 0").First
        Assert.Equal(6.375, s.Points(1).Offset, 4)
        Assert.Equal(0.0, s.Points(1).Elevation, 4)
        Assert.Equal(2.6667, s.Points(13).Elevation, 4)
    End Sub

    <Fact>
    Public Sub WallInsertionStartsAtTheCopingClearanceAndSideMirrors()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionLocation 0").First
        Assert.Equal(0.0417, s.Points(0).Offset, 4)
        Assert.Equal(0.0417, s.Points(0).Elevation, 4)
        Assert.Equal(17, s.Points.Count)
        Assert.Equal(4, s.Shapes.Count)
        Assert.Equal("CIPCoping", s.Shapes(1).Codes)
        Dim m = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionLocation 0", "param Side 1").First
        For i As Integer = 0 To s.Points.Count - 1
            Assert.Equal(-s.Points(i).Offset, m.Points(i).Offset, 4)
            Assert.Equal(s.Points(i).Elevation, m.Points(i).Elevation, 4)
        Next
    End Sub
End Class

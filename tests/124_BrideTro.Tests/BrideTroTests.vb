Imports Xunit

''' <summary>BrideTro (bridge traffic railing) through acad's SUBASSEMBLY runner.</summary>
Public Class BrideTroTests
    Private Const Dll As String = "BrideTro.dll"
    Private Const Cls As String = "BrideTro.BrideTro"
    ''' <summary>
    ''' Running with no drawings gives just the subassembly's own output.
    ''' </summary>
    Private Shared ReadOnly NoDrawing As String() = {}

    <Fact>
    Public Sub RailingIsOneClosedShapeOfNineLinks()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        Assert.Equal(10, s.Points.Count)
        Assert.Equal(9, s.Links.Count)
        ' The ninth link runs from point 9 back to point 1, which closes the railing outline.
        Assert.Equal({9, 1}, s.Links(8).Points)
        Assert.Single(s.Shapes)
        Assert.Equal("Barrier", s.Shapes(0).Codes)
        Assert.Equal(9, s.Shapes(0).Points.Length)
        Assert.All(s.Points, Sub(p) Assert.Equal("Barrier", p.Codes))
        ' Face 1.5 inches in from the origin, notch 0.06 deep, top 2.7867 up, back 1 ft 5 in behind the face.
        Assert.Equal(-0.125, s.Points(1).Offset, 4)
        ' Offsets and elevations are in feet. The face is 1.5 in = 0.125 ft left of the origin.
        Assert.Equal(1.0833, s.Points(2).Elevation, 4)
        ' This is the face offset plus the notch depth: -0.125 - 0.06 = -0.185.
        Assert.Equal(-0.185, s.Points(3).Offset, 4)
        Assert.Equal(2.7867, s.Points(5).Elevation, 4)
        ' The back lies 1 ft 5 in behind the face: -(1.5 + 17) / 12 = -1.5417.
        Assert.Equal(-1.5417, s.Points(6).Offset, 4)
        Assert.Equal(0.0033, s.Points(9).Elevation, 4)
    End Sub

    <Fact>
    Public Sub SideOneMirrorsAndSlopeDropsTheFace()
        Dim r = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        ' Side 1 mirrors every offset about the origin. The -0.0625 asserted below equals the
        ' 0.125 ft face offset times the 0.5 slope.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param Side 1", "param Slope 0.5").First
        For i As Integer = 0 To 9
            Assert.Equal(-r.Points(i).Offset, s.Points(i).Offset, 4)
        Next
        Assert.Equal(-0.0625, s.Points(1).Elevation, 4)
        ' Point 9 drops by the same 0.0625 from the unsloped run.
        Assert.Equal(r.Points(9).Elevation - 0.0625, s.Points(9).Elevation, 4)
    End Sub
End Class

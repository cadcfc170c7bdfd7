Imports Xunit

''' <summary>AlbeNor (guardrail post and beam) and PELTELINPipeGuiderail through acad's SUBASSEMBLY runner.</summary>
Public Class AlbeNorTests
    Private Const Dll As String = "AlbeNor.dll"
    Private Shared ReadOnly NoDrawing As String() = {}

    Private Shared Sub AssertPoint(ByVal s As SubassemblyRun.StationResult, ByVal i As Integer, ByVal offset As Double, ByVal elevation As Double)
        Assert.Equal(offset, s.Points(i).Offset, 4)
        Assert.Equal(elevation, s.Points(i).Elevation, 4)
    End Sub

    <Fact>
    Public Sub TimberPostBlockAndSingleBeam()
        Dim s = SubassemblyRun.Run(Dll, "AlbeNor.AlbeNor", NoDrawing).First
        Assert.Empty(s.Errors)
        ' Post 6 points, offset block 4, beam 6; post and block are shapes, the beam is links only.
        Assert.Equal(16, s.Points.Count)
        Assert.Equal(15, s.Links.Count)
        Assert.Equal(2, s.Shapes.Count)
        Assert.Equal({0, 1, 2, 3, 4, 5}, s.Shapes(0).Points)
        Assert.Equal({6, 7, 8, 9}, s.Shapes(1).Points)
        Assert.Equal("Guardrail", s.Shapes(0).Codes)
        ' 8 in timber post, beam height 2.0833 up, post depth 3.8333 down.
        AssertPoint(s, 2, 8.0 / 12, 2.0833)
        AssertPoint(s, 4, 8.0 / 12, -3.8333)
        ' The 14 in block grows 8 in away from the post's outside face.
        AssertPoint(s, 7, 16.0 / 12, 2.0833)
        AssertPoint(s, 8, 16.0 / 12, 2.0833 - 14.0 / 12)
        ' The beam is centred on the block; its first peak carries the feature-line code.
        AssertPoint(s, 10, 16.0 / 12, 2.0833 - (7.0 / 12 - 12.25 / 24))
        Assert.Equal(16.0 / 12 + 3.25 / 12, s.Points(11).Offset, 4)
        Assert.Equal("Guardrail,GuardRail_FeatureLine", s.Points(11).Codes)
    End Sub

    <Fact>
    Public Sub LeftInsideFaceSteelPostAndDoubleBeam()
        Dim s = SubassemblyRun.Run(Dll, "AlbeNor.AlbeNor", NoDrawing, "param Side 1", "param Face 1", "param PostType 3", "param BeamType 1",
                                   "param BeamHeight 3", "param PostDepth 4").First
        Assert.Equal(6 + 4 + 9, s.Points.Count)
        Assert.Equal(6 + 4 + 8, s.Links.Count)
        ' C6 post 6 in wide to the left; the block grows from the inside corner, away from the post (to the right).
        AssertPoint(s, 2, -0.5, 3)
        AssertPoint(s, 4, -0.5, -4)
        AssertPoint(s, 7, 8.0 / 12, 3)
        AssertPoint(s, 8, 8.0 / 12, 3 - 22.0 / 12)
        AssertPoint(s, 10, 8.0 / 12, 3 - (11.0 / 12 - 20.25 / 24))
        Assert.Equal(8.0 / 12 + 3.25 / 12, s.Points(11).Offset, 4)
    End Sub

    <Fact>
    Public Sub PipeGuiderailPostAtTheHorizontalOffset()
        Dim s = SubassemblyRun.Run(Dll, "AlbeNor.PELTELINPipeGuiderail", NoDrawing).First
        Assert.Empty(s.Errors)
        Assert.Equal(6, s.Points.Count)
        Assert.Equal(4, s.Links.Count)
        Assert.Equal("Rail", Assert.Single(s.Shapes).Codes)
        ' A 2 in post centred on 0.38, 3.5 high; the pipe rail feature line at the offset.
        AssertPoint(s, 1, 0.38 - 1.0 / 12, 0)
        AssertPoint(s, 3, 0.38 + 1.0 / 12, 3.5)
        AssertPoint(s, 5, 0.38, 0)
        Assert.Equal("Rail,PipeRail_FeatureLine", s.Points(5).Codes)
    End Sub

    <Fact>
    Public Sub HandrailTypesAddTheHandrailOutsideThePostMirroredBySide()
        Dim s = SubassemblyRun.Run(Dll, "AlbeNor.PELTELINPipeGuiderail", NoDrawing, "param GuiderailType 3", "param Side 1", "param HandrailHeight 3").First
        Assert.Equal(5 + 4, s.Points.Count)
        Assert.Equal(8, s.Links.Count)
        Assert.Equal(2, s.Shapes.Count)
        AssertPoint(s, 3, -(0.38 + 1.0 / 12), 3.5)
        AssertPoint(s, 5, -(0.38 + 1.0 / 12 + 0.125), 3)
        AssertPoint(s, 7, -(0.38 + 1.0 / 12 + 0.25), 3 - 0.125)
        Assert.Equal("Rail,PipeRail_FeatureLine", s.Points(6).Codes)
    End Sub

    <Fact>
    Public Sub InsideFaceHandrailSitsOnThePostsOtherSide()
        Dim s = SubassemblyRun.Run(Dll, "AlbeNor.PELTELINPipeGuiderail", NoDrawing, "param GuiderailType 1", "param Face 1").First
        AssertPoint(s, 5, 0.38 - 1.0 / 12 - 0.125, 2.83)
        AssertPoint(s, 6, 0.38 - 1.0 / 12 - 0.25, 2.83)
    End Sub
End Class

Imports Xunit

''' <summary>Curb through acad's SUBASSEMBLY runner.</summary>
Public Class CurbTests
    Private Const Cls As String = "BrataVan.Curb"

    <Fact>
    Public Sub TypeZeroCurbOnItsBaseFromTheFlowLine()
        ' The type 0 curb, drawn from the flow line, is 0.75 wide with its bottom 1.0833 down, its
        ' back top 0.4167 up and its front top at 0.1667.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        Assert.Equal(8, s.Points.Count)
        Assert.Equal(9, s.Links.Count)
        Assert.Equal({"Curb", "Base"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        Assert.Equal("Flowline_Gutter", s.Points(0).Codes)
        AssertPoint(s, 1, 0, -1.0833)
        AssertPoint(s, 2, 0.75, -1.0833)
        AssertPoint(s, 3, 0.75, 0.4167)
        AssertPoint(s, 4, 0, 0.1667)
        ' Base: extended 0.333 past the curb, 0.667 deep, its bottom the datum.
        AssertPoint(s, 6, 1.083, -1.7503)
        ' While there is a base, the curb's bottom link has no code and the datum moves to the
        ' base's bottom link.
        Assert.Equal("", s.Links(1).Codes)
        Assert.Equal("Datum", s.Links(7).Codes)
        Assert.Equal("TopCurb", s.Links(4).Codes)
    End Sub

    <Fact>
    Public Sub WithoutBaseTheCurbBottomIsTheDatum()
        ' A BaseDepth of 0 leaves out the base's points and shape, so the curb's own bottom link
        ' becomes the datum.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param BaseDepth 0").First
        Assert.Equal(5, s.Points.Count)
        Assert.Equal({"Curb"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        Assert.Equal("Datum", s.Links(1).Codes)
    End Sub

    <Fact>
    Public Sub TypeOneFromTheBackOnTheLeft()
        ' Inserted at the back, point 0 is coded BackCurb and the curb runs toward the road; Side
        ' 1 makes those offsets negative, out to −0.6667.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param CurbType 1", "param InsertionPoint 1", "param Side 1").First
        Assert.Equal("BackCurb", s.Points(0).Codes)
        AssertPoint(s, 1, 0, -1.5)
        AssertPoint(s, 2, -0.6667, -1.5)
        AssertPoint(s, 3, -0.6667, -0.5)
        AssertPoint(s, 4, -0.5, 0)
    End Sub
End Class

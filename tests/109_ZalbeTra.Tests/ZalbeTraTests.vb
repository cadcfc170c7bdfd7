Imports Xunit

''' <summary>ZalbeTra (railing or noise-wall profile with its footing) through acad's SUBASSEMBLY runner.</summary>
Public Class ZalbeTraTests
    ''' <summary>
    ''' Runs the ZalbeTra subassembly with no drawing and checks the barrier profile for each
    ''' footing type, side, insertion point and post height, along with any footing added under it.
    ''' Each test passes only param lines, so every other parameter keeps its default. In these
    ''' tests the barrier takes points 0 to 12 and links 0 to 12, and any footing points and links
    ''' follow from 13.
    ''' </summary>
    Private Const Dll As String = "ZalbeTra.dll"
    Private Const Cls As String = "ZalbeTra.ZalbeTra"
    Private Shared ReadOnly NoDrawing As String() = {}

    <Fact>
    Public Sub RailingProfileWithoutFootingIsOneShape()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionOffset 2").First
        Assert.Equal(13, s.Points.Count)
        Assert.Equal(13, s.Links.Count)
        Assert.Equal({"Barrier"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        Assert.Equal(2.0, s.Points(0).Offset, 4)
        Assert.Equal(8.0, s.Points(4).Elevation, 4)
        ' InsertionOffset 2 shifts the profile by 2: point 0 lands at 2 and point 12 at 2 plus the
        ' 1.3958 width.
        Assert.Equal(2 + 1.3958, s.Points(12).Offset, 4)
        ' The last link runs from point 12 back to point 0, closing the barrier shape.
        Assert.Equal({12, 0}, s.Links(12).Points)
    End Sub

    <Fact>
    Public Sub NoiseWallOnTheLeftWithTheTallPost()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionPoint 1", "param Side 1", "param WallHeight 1").First
        ' Side 1 mirrors the profile to negative offsets.
        Assert.Equal(-1.3958, s.Points(1).Offset, 4)
        ' The tall post reaches elevation 14.
        Assert.Equal(14.0, s.Points(5).Elevation, 4)
        Assert.Single(s.Shapes)
    End Sub

    <Fact>
    Public Sub CantileverFootingHangsFromTheBarrierBase()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param FootingType 1").First
        Assert.Equal({"Barrier", "Footing"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        ' Thirteen barrier points plus eight footing points make 21, and the footing shape holds
        ' those eight.
        Assert.Equal(21, s.Points.Count)
        Assert.Equal(8, s.Shapes(1).Points.Length)
        ' Toe 2.6 out, bottom 2 down and 7 wide, heel end 1.4 from the base.
        Assert.Equal(-2.6, s.Points(15).Offset, 4)
        Assert.Equal(-2.0, s.Points(16).Elevation, 4)
        Assert.Equal("Footing,Datum", s.Links(16).Codes)
        Assert.Equal(1.4, s.Points(19).Offset, 4)
        ' Any insertion but 0 swaps the toe and heel widths.
        Dim w = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param FootingType 1", "param InsertionPoint 1").First
        ' With insertion 1 the toe reaches 3.0 out instead of 2.6, while the heel end stays at
        ' 1.4.
        Assert.Equal(-3.0, w.Points(15).Offset, 4)
        Assert.Equal(1.4, w.Points(19).Offset, 4)
    End Sub

    <Fact>
    Public Sub FootingTwoWithAndWithoutLip()
        Dim lip = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param FootingType 2").First
        Assert.Equal(21, lip.Points.Count)
        Assert.Equal(-0.25, lip.Points(15).Offset, 4)
        Assert.Equal("Footing,Datum", lip.Links(16).Codes)
        Dim straight = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param FootingType 2", "param LLip 1").First
        ' LLip 1 drops two footing points, leaving 19.
        Assert.Equal(19, straight.Points.Count)
        ' Outside: the bottom edge (link 1 of the footing) is 4 down and carries the datum code.
        Assert.Equal(-4.0, straight.Points(14).Elevation, 4)
        Assert.Equal("Footing,Datum", straight.Links(14).Codes)
        Dim inside = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param FootingType 2", "param LLip 1", "param InsertionPoint 1").First
        ' With the other insertion point the datum code moves from link 14 to link 16.
        Assert.Equal("Footing", inside.Links(14).Codes)
        Assert.Equal("Footing,Datum", inside.Links(16).Codes)
    End Sub

    <Fact>
    Public Sub BlockFootingDeepensUnderTheTallPost()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param FootingType 3").First
        Assert.Equal(-6.5, s.Points(14).Elevation, 4)
        Dim tall = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param FootingType 3", "param WallHeight 1").First
        ' The tall post deepens the block footing by 2, from -6.5 to -8.5.
        Assert.Equal(-8.5, tall.Points(14).Elevation, 4)
        Assert.Equal(1.3958, tall.Points(15).Offset, 4)
        Assert.Equal("Footing,Datum", tall.Links(14).Codes)
    End Sub
End Class

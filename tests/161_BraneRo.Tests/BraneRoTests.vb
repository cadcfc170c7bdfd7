Imports Xunit

''' <summary>BraneRo (concrete barrier wall) and PELTELINSingleSlopeBarrierWall through acad's SUBASSEMBLY runner.</summary>
Public Class BraneRoTests
    Private Const Dll As String = "BraneRo.dll"
    Private Const Wall As String = "BraneRo.BraneRo"
    Private Const SingleSlope As String = "BraneRo.PELTELINSingleSlopeBarrierWall"
    Private Shared ReadOnly NoDrawing As String() = {}

    ''' <summary>
    ''' Offsets and elevations are compared to four decimal places.
    ''' </summary>
    Private Shared Sub AssertPoint(ByVal s As SubassemblyRun.StationResult, ByVal i As Integer, ByVal offset As Double, ByVal elevation As Double)
        Assert.Equal(offset, s.Points(i).Offset, 4)
        Assert.Equal(elevation, s.Points(i).Elevation, 4)
    End Sub

    <Fact>
    Public Sub FullWallIsOneClosedShapeTwoFeetWide()
        Dim s = SubassemblyRun.Run(Dll, Wall, NoDrawing).First
        Assert.Empty(s.Errors)
        Assert.Equal(8, s.Points.Count)
        Assert.Equal(8, s.Links.Count)
        ' One closed shape holds all eight points.
        Assert.Equal(8, Assert.Single(s.Shapes).Points.Length)
        ' The top runs from 7.25 in to 16.75 in, 9.5 in wide at 32 in high; the base ends at 2 ft.
        AssertPoint(s, 3, 7.25 / 12, 32.0 / 12)
        AssertPoint(s, 4, 16.75 / 12, 32.0 / 12)
        AssertPoint(s, 7, 2, 0)
        Assert.Equal("Barrier,Top", s.Links(3).Codes)
        Assert.Equal("Datum", s.Links(7).Codes)
    End Sub

    <Fact>
    Public Sub HalfWallWithFootingMirroredBySide()
        ' Side 1 mirrors the offsets to negative values.
        Dim s = SubassemblyRun.Run(Dll, Wall, NoDrawing, "param FullHalfWall 1", "param FootingDepth 0.5", "param Side 1").First
        Assert.Equal(6 + 4, s.Points.Count)
        Assert.Equal(2, s.Shapes.Count)
        AssertPoint(s, 4, -1.25, 32.0 / 12)
        AssertPoint(s, 5, -1.25, 0)
        ' The datum moves from the wall's base to the footing's underside.
        Assert.Equal("Barrier", s.Links(5).Codes)
        AssertPoint(s, 8, -1.25, -0.5)
        Assert.Equal("Datum", s.Links(8).Codes)
    End Sub

    <Fact>
    Public Sub TopInsertedHalfWallLaysItsBaseFirst()
        ' With InsertionPoint 1, the wall is laid from the other end, so link 0 is the Datum base.
        Dim s = SubassemblyRun.Run(Dll, Wall, NoDrawing, "param FullHalfWall 1", "param InsertionPoint 1").First
        AssertPoint(s, 1, 1.25, 0)
        ' 1.25 minus 7.75 in, about 0.604 ft, at the 32 in top.
        AssertPoint(s, 4, 1.25 - 7.75 / 12, 32.0 / 12)
        AssertPoint(s, 5, 0, 32.0 / 12)
        Assert.Equal("Datum", s.Links(0).Codes)
        Assert.Equal("Barrier", s.Links(5).Codes)
    End Sub

    <Fact>
    Public Sub SingleSlopeBarrierWithSubsurfaceDepth()
        Dim s = SubassemblyRun.Run(Dll, SingleSlope, NoDrawing).First
        Assert.Empty(s.Errors)
        Assert.Equal(6, s.Points.Count)
        Assert.Equal(6, Assert.Single(s.Shapes).Points.Length)
        AssertPoint(s, 1, 7.25 / 12, 38.0 / 12)
        AssertPoint(s, 2, 15.0 / 12, 38.0 / 12)
        ' By default the wall reaches 2 ft below the insertion elevation.
        AssertPoint(s, 4, 15.0 / 12, -2)
        AssertPoint(s, 5, 0, -2)
        Assert.Equal("Barrier,Top", s.Links(2).Codes)
        Assert.Equal("Datum", s.Links(3).Codes)
    End Sub

    <Fact>
    Public Sub SoundWallTypeRaisesTheBackAndOutsideInsertionMirrors()
        ' Type 2 stands 56 in high with its top running from 8.5 in to 18.5 in; the depth
        ' parameter lowers the bottom to -3.
        Dim s = SubassemblyRun.Run(Dll, SingleSlope, NoDrawing, "param TypeofBarrier 2", "param SubSurfaceBarrierDepth 3").First
        Assert.Equal(7, s.Points.Count)
        AssertPoint(s, 2, 8.5 / 12, 56.0 / 12)
        AssertPoint(s, 3, 18.5 / 12, 56.0 / 12)
        AssertPoint(s, 5, 18.5 / 12, -3)
        ' With outside insertion on the left, point 1 sits at offset 0 at the top and the base
        ' reaches -18.5 in.
        Dim o = SubassemblyRun.Run(Dll, SingleSlope, NoDrawing, "param TypeofBarrier 2", "param InsertionPoint 1", "param Side 1").First
        AssertPoint(o, 1, 0, 56.0 / 12)
        AssertPoint(o, 4, -18.5 / 12, 0)
    End Sub

    <Fact>
    Public Sub FootingAddsTheFooterAndItsTriangleToTheShape()
        ' A 1 ft footing adds four points between elevations -2 and -3, reaching 2.5 ft beyond the
        ' base and 78.5 in back from there.
        Dim s = SubassemblyRun.Run(Dll, SingleSlope, NoDrawing, "param TypeofBarrier 1", "param FootingDepth 1").First
        Assert.Equal(10, s.Points.Count)
        Assert.Equal(10, Assert.Single(s.Shapes).Points.Length)
        AssertPoint(s, 4, 18.5 / 12, -2)
        AssertPoint(s, 6, 18.5 / 12 + 2.5, -3)
        AssertPoint(s, 7, 18.5 / 12 + 2.5 - 78.5 / 12, -3)
        AssertPoint(s, 9, 0, -2)
    End Sub
End Class

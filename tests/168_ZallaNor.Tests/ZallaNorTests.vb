Imports Xunit

''' <summary>ZallaNor and PELTELINSingleSlopeMedianTrafficRailing (single-slope traffic railings) through acad's SUBASSEMBLY runner.</summary>
Public Class ZallaNorTests
    Private Const Dll As String = "ZallaNor.dll"
    Private Shared ReadOnly NoDrawing As String() = {}

    ''' <summary>
    ''' Compares one point of a station's result to four decimal places, so values such as 4/3 need
    ''' no exact floating-point match.
    ''' </summary>
    Private Shared Sub AssertPoint(ByVal s As SubassemblyRun.StationResult, ByVal i As Integer, ByVal offset As Double, ByVal elevation As Double)
        Assert.Equal(offset, s.Points(i).Offset, 4)
        Assert.Equal(elevation, s.Points(i).Elevation, 4)
    End Sub

    <Fact>
    Public Sub RailingDrawsSevenPointsSixLinksAndTheNotchedShape()
        Dim s = SubassemblyRun.Run(Dll, "ZallaNor.ZallaNor", NoDrawing).First
        Assert.Empty(s.Errors)
        Assert.Equal(7, s.Points.Count)
        Assert.Equal(6, s.Links.Count)
        ' Assert.Single fails unless exactly one shape is made; its Points list holds the indices
        ' of all six links, 0 to 5.
        Assert.Equal({0, 1, 2, 3, 4, 5}, Assert.Single(s.Shapes).Points) ' the links of the shape
        Assert.Equal("Barrier", s.Shapes(0).Codes)
        ' Side 0 draws toward negative offsets; the base rises 2% outward, the top is 3/4 wide, the 1/8 notch 1 below the top.
        AssertPoint(s, 0, 0, 0)
        AssertPoint(s, 1, -4.0 / 3, 0.02 * 4 / 3)
        AssertPoint(s, 2, -0.75, 3 + 0.02 * 4 / 3)
        AssertPoint(s, 4, 0, 2 + 0.02 * 4 / 3)
        AssertPoint(s, 5, -0.125, 1.875 + 0.02 * 4 / 3)
        ' The notch's foot sits on the base, which rises 2% outward from point 0: 0.125 × 0.02 =
        ' 0.0025.
        AssertPoint(s, 6, -0.125, 0.0025)
        Assert.Equal(-0.02, s.Output("Slope"), 4)
    End Sub

    <Fact>
    Public Sub OtherInsertionPointPutsTheNotchOnTheFarFaceAndTheOffsetMovesTheShape()
        ' With the offset of 0.5 the shape starts 0.5 − 0.125 = 0.375 out, and point 1 lies 0.375
        ' × 0.02 = 0.0075 up the same 2% base.
        Dim s = SubassemblyRun.Run(Dll, "ZallaNor.ZallaNor", NoDrawing, "param InsertionPoint 1", "param Side 1", "param InsertionPointOffset 0.5").First
        AssertPoint(s, 1, 0.375, 0.0075)
        AssertPoint(s, 3, 0.375 + 4.0 / 3, 3.0075)
        ' 29/24 is the 4/3 width less the 1/8 notch. The notch point is 1.875 above the base plus
        ' point 1's 0.0075, giving 1.8825.
        AssertPoint(s, 5, 0.375 + 29.0 / 24, 1.8825)
        AssertPoint(s, 6, 0.375 + 29.0 / 24, 0.0075 + 29.0 / 24 * 0.02)
    End Sub

    <Fact>
    Public Sub MedianRailingDrawsFourPointsMirroredBySide()
        Dim right = SubassemblyRun.Run(Dll, "ZallaNor.PELTELINSingleSlopeMedianTrafficRailing", NoDrawing).First
        Assert.Equal(4, right.Points.Count)
        Assert.Equal(4, right.Links.Count)
        Assert.Equal({0, 1, 2, 3}, Assert.Single(right.Shapes).Points)
        ' The default side draws toward positive offsets: the base is 1 wide and falls 0.02 over
        ' that width.
        AssertPoint(right, 1, 1, -0.02)
        AssertPoint(right, 2, 5.0 / 12, 3)
        AssertPoint(right, 3, 0, 3)
        ' Side 1 mirrors every offset. A slope of -0.04 drops the 1-wide base by 0.04 and comes
        ' back as the Slope output.
        Dim left = SubassemblyRun.Run(Dll, "ZallaNor.PELTELINSingleSlopeMedianTrafficRailing", NoDrawing, "param Side 1", "param Slope -0.04").First
        AssertPoint(left, 1, -1, -0.04)
        AssertPoint(left, 2, -5.0 / 12, 3)
        Assert.Equal(-0.04, left.Output("Slope"), 4)
    End Sub
End Class

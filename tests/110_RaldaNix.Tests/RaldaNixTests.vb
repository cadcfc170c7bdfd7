Imports Xunit

''' <summary>RaldaNix (paved ditch, or ditch against a wall) through acad's SUBASSEMBLY runner.</summary>
Public Class RaldaNixTests
    ''' <summary>
    ''' Runs the RaldaNix ditch subassembly with no drawing and checks the points of its closed
    ''' ditch shape. It covers the default layout and changes to the wall slope, back slope, caps,
    ''' insertion and side. AssertPoint compares offset and elevation to four decimal places, so the
    ''' expected values are rounded results of the 0.33 paving thickness and the slope geometry.
    ''' </summary>
    Private Const Dll As String = "RaldaNix.dll"
    Private Const Cls As String = "RaldaNix.RaldaNix"
    Private Shared ReadOnly NoDrawing As String() = {}

    Private Shared Sub AssertPoint(ByVal s As SubassemblyRun.StationResult, ByVal i As Integer, ByVal offset As Double, ByVal elevation As Double)
        Assert.Equal(offset, s.Points(i).Offset, 4)
        Assert.Equal(elevation, s.Points(i).Elevation, 4)
    End Sub

    <Fact>
    Public Sub DitchAgainstAVerticalWallWithASlopedBack()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        Assert.Equal(8, s.Points.Count)
        Assert.Equal(8, s.Links.Count)
        Assert.Equal({"Ditch"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        ' Points 1 and 2 sit 0.33 from offset 0, with the ditch 0.5 deep.
        AssertPoint(s, 1, 0.33, 0)
        AssertPoint(s, 2, 0.33, -0.5)
        ' The wall's foot (0, -0.83) is added fourth; then the ditch bottom and back slope.
        AssertPoint(s, 3, 0, -0.83)
        AssertPoint(s, 4, 1.83, -0.5)
        AssertPoint(s, 5, 2.33, 0)
        ' Paving under the 1:1 back slope: its outer end and the corner under the flow line, 0.33 thick.
        AssertPoint(s, 6, 2.5633, -0.2333)
        ' Following that parallel line down to elevation -0.83 (0.5 + 0.33) gives offset 2.5633 -
        ' 0.5967 = 1.9667.
        AssertPoint(s, 7, 1.9667, -0.83)
        Assert.Equal("DitchIn,Ditch", s.Points(0).Codes)
        Assert.Equal("FlowlineDitch,Ditch", s.Points(2).Codes)
        Assert.Equal("Top,DitchTop,Ditch", s.Links(0).Codes)
        Assert.Equal("DitchBottom,Datum", s.Links(5).Codes)
    End Sub

    <Fact>
    Public Sub SlopedWallPavingKeepsItsThickness()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param WallSlopeIndex 2").First
        AssertPoint(s, 0, 0, 0)
        ' WallSlopeIndex 2 gives a wall that runs 1.66 out over the 0.83 depth, a 2:1 slope.
        AssertPoint(s, 1, 1.66, -0.83)
        Assert.Equal(0.738, s.Points(2).Offset, 3)
        Assert.Equal(0.0, s.Points(2).Elevation, 4)
        Assert.Equal(1.738, s.Points(3).Offset, 3)
        Assert.Equal(-0.5, s.Points(3).Elevation, 4)
    End Sub

    <Fact>
    Public Sub SquareAndVerticalCaps()
        Dim square = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param BackSlopeIndex 0").First
        ' BackSlopeIndex 0 makes the back vertical at 1.83, with square paving 0.33 further out at
        ' 2.16.
        AssertPoint(square, 5, 1.83, 0)
        AssertPoint(square, 6, 2.16, 0)
        AssertPoint(square, 7, 2.16, -0.83)
        Assert.Equal("Ditch", square.Links(5).Codes)
        Dim vertical = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param VerticalCaps 1").First
        ' A vertical cap drops straight down from 2.33 by 0.33 × √2 = 0.4667, which is the same
        ' 0.33 thickness measured square to the 1:1 slope.
        AssertPoint(vertical, 6, 2.33, -0.4667)
    End Sub

    <Fact>
    Public Sub OtherInsertionStartsAtTheBackAndSideMirrors()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param Insertion 1").First
        Assert.Equal("DitchOut,Ditch", s.Points(0).Codes)
        AssertPoint(s, 1, 0.5, -0.5)
        AssertPoint(s, 2, 2.0, -0.5)
        AssertPoint(s, 5, 2.33, -0.83)
        AssertPoint(s, 6, 0.3633, -0.83)
        AssertPoint(s, 7, -0.2333, -0.2333)
        Dim m = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param Insertion 1", "param Side 1").First
        ' Side 1 negates the offset and keeps the elevation of each of the eight points of the
        ' unmirrored run.
        For i As Integer = 0 To 7
            AssertPoint(m, i, -s.Points(i).Offset, s.Points(i).Elevation)
        Next
    End Sub
End Class

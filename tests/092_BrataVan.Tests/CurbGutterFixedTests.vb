Imports Xunit

''' <summary>CurbGutterFixed through acad's SUBASSEMBLY runner.</summary>
Public Class CurbGutterFixedTests
    Private Const Cls As String = "BrataVan.CurbGutterFixed"
    ' Drop-curb trigger: a line on layer DROP 5 right of CL from station 100 to 200.
    Private Shared ReadOnly Drawing As String() = {"ALIGNMENT CL 0,0 1000,0", "LAYER Make DROP", "LINE 100,-5 200,-5", ""}

    <Fact>
    Public Sub CurbAndGutterFromTheLipWithBase()
        ' Measured from the lip, point 2 to point 3 is the back of the curb, 1.3333 out, running
        ' from 0.5 below up to 0.4167 above; the default gutter slope is read back as the Slope
        ' output.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        Assert.Equal(9, s.Points.Count)
        Assert.Equal(10, s.Links.Count)
        Assert.Equal({"Curb", "Base"}, s.Shapes.Select(Function(x) x.Codes).ToArray())
        Assert.Equal("Flange", s.Points(0).Codes)
        AssertPoint(s, 2, 1.3333, -0.5)
        AssertPoint(s, 3, 1.3333, 0.4167)
        AssertPoint(s, 4, 0.5833, 0.1667)
        AssertPoint(s, 5, 0.5833, 0)
        Assert.Equal(-0.02, s.Output("Slope"), 4)
    End Sub

    <Fact>
    Public Sub FlatBottomFollowsTheSlope()
        ' A flat bottom tilts with the −0.05 slope: 1.3333 × −0.05 − 0.5 = −0.5667 at point 2, and
        ' 1.6663 × −0.05 − 0.5 = −0.5833 at point 6.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param FlatBottom 1", "param Slope -0.05").First
        AssertPoint(s, 2, 1.3333, -0.5667)
        AssertPoint(s, 6, 1.6663, -0.5833)
    End Sub

    <Fact>
    Public Sub DropCurbWhereTheTriggerReachesTheStationOnThatSide()
        Dim r = SubassemblyRun.Run(Dll, Cls, Drawing, "mode corridor", "alignment CL", "station 150", "station 300", "elevation 100",
                                   "offsettarget DropCurbTrigger DROP")
        ' At 150 the trigger applies: type 0 becomes the drop curb (back 0.5 high); at 300 it does not.
        Assert.Equal(0.0, r.Stations(0).Points(3).Elevation, 4)
        Assert.Equal(0.4167, r.Stations(1).Points(3).Elevation, 4)
        ' On the left the curb lies on the side away from the DROP line, which is right of CL, so
        ' even at station 150 the back keeps its full 0.4167 height.
        Dim left = SubassemblyRun.Run(Dll, Cls, Drawing, "mode corridor", "alignment CL", "station 150", "elevation 100",
                                      "param Side 1", "offsettarget DropCurbTrigger DROP").First
        Assert.Equal(0.4167, left.Points(3).Elevation, 4)
    End Sub
End Class

Imports Xunit

''' <summary>VelneVel (closed barrier-wall-and-footing shape) through acad's SUBASSEMBLY runner.</summary>
Public Class VelneVelTests
    Private Const Dll As String = "VelneVel.dll"
    Private Const Cls As String = "VelneVel.VelneVel"
    Private Shared ReadOnly NoDrawing As String() = {}

    ' Corridor along CL (east), lane connection: a 3D line on layer LANE at elevation z, 5 right of CL.
    Private Shared Function Corridor(ByVal z As String) As String()
        Return {"ALIGNMENT CL 0,0 1000,0", "LAYER Make LANE", "LINE 0,-5," & z & " 1000,-5," & z, ""}
    End Function

    <Fact>
    Public Sub LaneDeltaSizesTheFootingOfTheClosedShape()
        ' The default delta of 2 gives a 2.75 ft footing reaching 0.75 behind the wall.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        Assert.Empty(s.Errors)
        Assert.Equal(13, s.Points.Count)
        Assert.Equal(13, s.Links.Count)
        Assert.Equal(13, Assert.Single(s.Shapes).Points.Length)
        Assert.Equal("Barrier", s.Shapes(0).Codes)
        Assert.Equal(-0.75, s.Points(2).Offset, 4)
        Assert.Equal(-1.8333, s.Points(3).Elevation, 4)
        Assert.Equal(2.0, s.Points(4).Offset, 4)
        Assert.Equal(2.0, s.Points(5).Elevation, 4)
        Assert.Equal("Datum", s.Links(3).Codes)
    End Sub

    <Fact>
    Public Sub SmallDeltaDrawsTheWallWithoutFooting()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param LaneDelta 0.4").First
        Assert.Equal(11, s.Points.Count)
        Assert.Equal(-(4.0 / 3 + 0.4), s.Points(1).Elevation, 4)
        Assert.Equal(2.0, s.Points(2).Offset, 4)
    End Sub

    <Fact>
    Public Sub OtherInsertionHangsTheFootingBelowMirroredBySide()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionPoint 1", "param Side 1").First
        Assert.Equal(13, s.Points.Count)
        Assert.Equal(-(2 + 11.0 / 6), s.Points(1).Elevation, 4)
        Assert.Equal(-2.75, s.Points(2).Offset, 4)
        Assert.Equal(-2.0, s.Points(4).Offset, 4)
    End Sub

    <Fact>
    Public Sub LaneConnectionTargetGivesTheDeltaInCorridorMode()
        ' Origin at 100, lane connection at 103: a delta of 3 gives a 3.25 ft footing.
        Dim s = SubassemblyRun.Run(Dll, Cls, Corridor("103"), "mode corridor", "alignment CL", "station 100", "elevation 100",
                                   "elevationtarget LaneConnection LANE").First
        Assert.Empty(s.Errors)
        Assert.Equal(-1.25, s.Points(2).Offset, 4)
        Assert.Equal(3.0, s.Points(5).Elevation, 4)
    End Sub

    <Fact>
    Public Sub SmallTargetDeltaDrawsTheStepFromTheTargetWithTheDatumUnderTheFooting()
        ' Origin at 100, lane connection at 100.3: the low-step shape steps 0.3, not the LaneDelta of 2.
        Dim s = SubassemblyRun.Run(Dll, Cls, Corridor("100.3"), "mode corridor", "alignment CL", "station 100", "elevation 100",
                                   "elevationtarget LaneConnection LANE").First
        Assert.Equal(11, s.Points.Count)
        Assert.Equal(-(4.0 / 3 + 0.3), s.Points(1).Elevation, 4)
        Assert.Equal(-0.3, s.Points(3).Elevation, 4)
        Assert.Equal("Barrier", s.Links(0).Codes)
        Assert.Equal("Datum", s.Links(1).Codes)
        ' With the footing hung below, the origin side's sloped edge breaks 7/12 above the back face's top.
        Dim h = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionPoint 1").First
        Assert.Equal(1 / 4.0 + 7.0 / 12, h.Points(11).Elevation, 4)
    End Sub

    <Fact>
    Public Sub TooLargeADifferenceRecordsAnErrorAndDrawsNothing()
        Dim s = SubassemblyRun.Run(Dll, Cls, Corridor("95.5"), "mode corridor", "alignment CL", "station 100", "elevation 100",
                                   "elevationtarget LaneConnection LANE").First
        Assert.Empty(s.Points)
        Assert.Equal("Error User1: Vertical difference between lanes/shoulders to large: 4.5 (VelneVel)", Assert.Single(s.Errors))
    End Sub
End Class

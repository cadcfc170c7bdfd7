Imports Xunit

''' <summary>MineLor (retaining wall with footing and key) through acad's SUBASSEMBLY runner.</summary>
Public Class MineLorTests
    Private Const Dll As String = "MineLor.dll"
    Private Const Cls As String = "MineLor.MineLor"
    Private Shared ReadOnly NoDrawing As String() = {}

    ' Corridor along CL (east), wall-top target: a 3D line on layer WALLTOP at elevation topZ, 5 right of CL.
    Private Shared Function Corridor(ByVal topZ As Double) As String()
        Dim z As String = topZ.ToString(Globalization.CultureInfo.InvariantCulture)
        Return {"ALIGNMENT CL 0,0 1000,0", "LAYER Make WALLTOP", "LINE 0,-5," & z & " 1000,-5," & z, ""}
    End Function

    <Fact>
    Public Sub FaceOfWallInsertionDrawsWallFootingAndKeyAsOneShape()
        Dim r = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionPoint 0")
        Dim s = r.First
        Assert.Equal(14, s.Points.Count)
        Assert.Equal(14, s.Links.Count)
        Assert.Single(s.Shapes)
        Assert.Equal("RWall", s.Shapes(0).Codes)
        Assert.Equal(14, s.Shapes(0).Points.Length)
        ' Face of wall from the origin up to the wall height less the footing cover (8 - 2), then the wall thickness across.
        Assert.Equal("RWFront", s.Points(0).Codes)
        Assert.Equal(6.0, s.Points(1).Elevation, 4)
        Assert.Equal("RWTop", s.Points(1).Codes)
        Assert.Equal(0.5, s.Points(2).Offset, 4)
        ' Footing bottom: cover 2 plus footing depth 0.67, key 0.5 below that.
        Assert.Equal(-2.67, s.Points(6).Elevation, 4)
        Assert.Equal(-3.17, s.Points(8).Elevation, 4)
        Assert.Equal("Top,RWTop", s.Links(0).Codes)
        Assert.Equal(0.06, s.Output("WallBackSlope"), 4)
    End Sub

    <Fact>
    Public Sub LeftSideMirrorsTheOffsets()
        Dim right = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionPoint 0").First
        Dim left = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionPoint 0", "param Side 1").First
        For i As Integer = 0 To right.Points.Count - 1
            Assert.Equal(-right.Points(i).Offset, left.Points(i).Offset, 4)
            Assert.Equal(right.Points(i).Elevation, left.Points(i).Elevation, 4)
        Next
    End Sub

    <Fact>
    Public Sub PavementInsertionHangsTheWallBelowTheOrigin()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        Assert.Equal("RWHinge", s.Points(0).Codes)
        Assert.Equal(0.33, s.Points(1).Elevation, 4)
        ' Front of wall at the wall height less the cover below the pavement, footing bottom at the full height.
        Assert.Equal("RWFront", s.Points(3).Codes)
        Assert.Equal(-6.0, s.Points(3).Elevation, 4)
        Assert.Equal(-8.0, s.Points(4).Elevation, 4)
        Assert.Equal("Wall", s.Links(3).Codes)
    End Sub

    <Fact>
    Public Sub WallTopTargetSetsTheWallHeightInCorridorMode()
        Dim r = SubassemblyRun.Run(Dll, Cls, Corridor(110),
                                   "mode corridor", "alignment CL", "stations 100 200 100", "elevation 100",
                                   "param InsertionPoint 0", "elevationtarget WallTopElevation WALLTOP")
        Assert.Equal(2, r.Stations.Count)
        For Each s In r.Stations
            Assert.Empty(s.Errors)
            Assert.Equal(10.0, s.Points(1).Elevation, 4)
        Next
    End Sub

    <Fact>
    Public Sub WallTopBelowTheConnectorIsAWarningAndNothingIsDrawn()
        Dim r = SubassemblyRun.Run(Dll, Cls, Corridor(95),
                                   "mode corridor", "alignment CL", "station 100", "elevation 100",
                                   "param InsertionPoint 0", "elevationtarget WallTopElevation WALLTOP")
        Dim s = r.First
        Assert.Empty(s.Points)
        Assert.Contains(s.Errors, Function(e) e.StartsWith("Warning DesignError: Top of wall is lower than face of wall connector"))
    End Sub

    <Fact>
    Public Sub WithoutTargetTheWallHeightParameterHolds()
        Dim r = SubassemblyRun.Run(Dll, Cls, Corridor(110),
                                   "mode corridor", "alignment CL", "station 100", "elevation 100",
                                   "param InsertionPoint 0", "param WallHeight 5")
        Assert.Equal(3.0, r.First.Points(1).Elevation, 4)
    End Sub
End Class

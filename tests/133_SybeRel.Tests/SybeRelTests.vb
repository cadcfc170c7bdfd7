Imports Xunit

''' <summary>SybeRel (barrier wall with cap and sheet-pile wall) through acad's SUBASSEMBLY runner.</summary>
Public Class SybeRelTests
    Private Const Dll As String = "SybeRel.dll"
    Private Const Cls As String = "SybeRel.SybeRel"
    Private Shared ReadOnly NoDrawing As String() = {}
    ' Front face up to the footing depth: 0.25 + 7/12 + 1.5.
    Private Const FaceTop As Double = 0.25 + 7.0 / 12.0 + 1.5
    Private Const BaseBarrier As Double = 7.0 / 3.0

    ' Corridor along CL (east), top-of-wall profile: a 3D line on layer WALLTOP at elevation topZ, 5 right of CL.
    Private Shared Function Corridor(ByVal topZ As Double) As String()
        Dim z As String = topZ.ToString(Globalization.CultureInfo.InvariantCulture)
        Return {"ALIGNMENT CL 0,0 1000,0", "LAYER Make WALLTOP", "LINE 0,-5," & z & " 1000,-5," & z, ""}
    End Function

    Private Shared Function InCorridor(ParamArray more As String()) As String()
        Return {"mode corridor", "alignment CL", "station 100", "elevation 100", "param WallHeight 4",
                "elevationtarget WallTopControlElevation WALLTOP"}.Concat(more).ToArray()
    End Function

    <Fact>
    Public Sub DefaultsDrawTheCappedWallAndTheSheetPileWall()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param WallHeight 4").First
        Assert.Empty(s.Errors)
        Assert.Equal(17, s.Points.Count)
        Assert.Equal(17, s.Links.Count)
        Assert.Equal(2, s.Shapes.Count)
        Assert.Equal(13, s.Shapes(0).Points.Length)
        Assert.Equal("Barrier", s.Shapes(0).Codes)
        Assert.Equal("Wall", s.Shapes(1).Codes)
        ' Wall top at the face top plus the height above the base barrier; the cap spans wall, sheet wall and cap back.
        Assert.Equal(FaceTop + 4 - BaseBarrier, s.Points(4).Elevation, 4)
        Assert.Equal(5.0 / 12.0 + 0.1875 + 31.0 / 48.0 + 0.5 + 0.5, s.Points(5).Offset, 4)
        Assert.Equal("Barrier,Top", s.Links(4).Codes)
        Assert.Equal("Barrier,Datum", s.Links(11).Codes)
        ' The sheet wall hangs under the cap from pt 8 to pt 10, to the penetration below pt 1.
        Assert.Equal(s.Points(8).Offset, s.Points(13).Offset, 4)
        Assert.Equal(s.Points(10).Offset, s.Points(14).Offset, 4)
        Assert.Equal(0.25 - 8, s.Points(15).Elevation, 4)
        Assert.Equal("Wall", s.Points(15).Codes)
    End Sub

    <Fact>
    Public Sub IncludeCapOneDrawsTheBareOutlineMirroredBySide()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param IncludeCap 1", "param Side 1", "param WallHeight 4").First
        Assert.Equal(8, s.Points.Count)
        Assert.Single(s.Shapes)
        Assert.Equal(-(5.0 / 12.0 + 0.1875 + 31.0 / 48.0), s.Points(5).Offset, 4)
        Assert.Equal(-1.5, s.Points(6).Elevation, 4)
    End Sub

    <Fact>
    Public Sub IncludeSheetWallOneLeavesTheSheetWallOut()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param IncludeSheetWall 1").First
        Assert.Equal(13, s.Points.Count)
        Assert.Single(s.Shapes)
    End Sub

    <Fact>
    Public Sub TopOfWallProfileLowersTheWallInCorridorMode()
        Dim s = SubassemblyRun.Run(Dll, Cls, Corridor(103), InCorridor()).First
        Assert.Empty(s.Errors)
        Assert.Equal(FaceTop + 3 - BaseBarrier, s.Points(4).Elevation, 4)
    End Sub

    <Fact>
    Public Sub ProfileHigherThanTheWallHeightLeavesIt()
        Dim s = SubassemblyRun.Run(Dll, Cls, Corridor(110), InCorridor()).First
        Assert.Equal(FaceTop + 4 - BaseBarrier, s.Points(4).Elevation, 4)
    End Sub

    <Fact>
    Public Sub ProfileBelowTheBaseBarrierKeepsTheWallJustAboveIt()
        Dim s = SubassemblyRun.Run(Dll, Cls, Corridor(102), InCorridor()).First
        Assert.Equal(FaceTop + 0.0001, s.Points(4).Elevation, 4)
    End Sub

    <Fact>
    Public Sub ProfileBelowTheInsertionIsAWarningAndTheHeightHolds()
        Dim s = SubassemblyRun.Run(Dll, Cls, Corridor(99), InCorridor()).First
        Assert.Contains(s.Errors, Function(e) e.StartsWith("Warning") AndAlso e.Contains("Top of Wall profile is below insertion profile"))
        Assert.Equal(FaceTop + 4 - BaseBarrier, s.Points(4).Elevation, 4)
    End Sub
End Class

Imports Xunit

''' <summary>BrateLix (retaining wall with a pad beneath) through acad's SUBASSEMBLY runner.</summary>
Public Class BrateLixTests
    Private Const Dll As String = "BrateLix.dll"
    Private Const Cls As String = "BrateLix.BrateLix"
    Private Shared ReadOnly NoDrawing As String() = {}
    ' Corridor along CL (east); wall top and bottom profiles: 3D lines on layers TOP and BOTTOM 5 right of CL;
    ' EG a level surface at 99.
    Private Shared ReadOnly Drawing As String() = {"ALIGNMENT CL 0,0 1000,0", "SURFACE EG 99",
                                                  "LAYER Make TOP", "LINE 0,-5,105 1000,-5,105", "",
                                                  "LAYER Make BOTTOM", "LINE 0,-5,97 1000,-5,97", ""}

    ''' <summary>
    ''' The subassembly is placed at station 100 on CL with its origin at elevation 100. The extra
    ''' inputs are appended after these.
    ''' </summary>
    Private Shared Function InCorridor(ParamArray more As String()) As String()
        Return {"mode corridor", "alignment CL", "station 100", "elevation 100"}.Concat(more).ToArray()
    End Function

    Private Shared Sub AssertPoint(ByVal s As SubassemblyRun.StationResult, ByVal i As Integer, ByVal offset As Double, ByVal elevation As Double)
        Assert.Equal(offset, s.Points(i).Offset, 4)
        Assert.Equal(elevation, s.Points(i).Elevation, 4)
    End Sub

    <Fact>
    Public Sub WallHangsBelowTheOriginWithThePadBeneath()
        ' 3.5 is also the default pad width.
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param PadWidth 3.5").First
        Assert.Empty(s.Errors)
        Assert.Equal(10, s.Points.Count)
        Assert.Equal(10, s.Links.Count)
        Assert.Equal(2, s.Shapes.Count)
        Assert.Equal("RWall", s.Shapes(0).Codes)
        ' Centred on the origin: 0.8 wide, face connection 10 down, bottom 2 further; the pad 3.5 wide, 0.6667 deep.
        AssertPoint(s, 1, -0.4, 0)
        AssertPoint(s, 2, -0.4, -10)
        AssertPoint(s, 3, -0.4, -12)
        AssertPoint(s, 5, 0.4, 0)
        AssertPoint(s, 6, -1.75, -12)
        ' The pad runs 1.75 each way from the centre and drops 0.6667 below the bottom at -12.
        AssertPoint(s, 8, 1.75, -12.6667)
        Assert.Equal("RWall,Top", s.Links(5).Codes)
        Assert.Equal("RWall,Datum", s.Links(8).Codes)
    End Sub

    <Fact>
    Public Sub PadIsThreeAndAHalfWideByDefault()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing).First
        AssertPoint(s, 6, -1.75, -12)
        AssertPoint(s, 7, 1.75, -12)
    End Sub

    <Fact>
    Public Sub FaceOfWallInsertionOnTheLeftPutsTheTopCodeOnTheFace()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param InsertionPoint 1", "param Side 1", "param WallHeight 6").First
        ' With the face-of-wall insertion on side 1, the wall runs from the origin to -0.8. The 6
        ' height puts the face connection at -6 and the bottom 2 lower at -8.
        AssertPoint(s, 2, -0.8, 0)
        AssertPoint(s, 3, -0.8, -6)
        AssertPoint(s, 4, -0.8, -8)
        Assert.Equal("RWall,Top", s.Links(2).Codes)
        Assert.Equal("RWall", s.Links(5).Codes)
    End Sub

    <Fact>
    Public Sub TopAndBottomProfilesSetTheWallInCorridorMode()
        ' Top 105 less the coping cover, bottom 97, face connection the ground cover above the bottom.
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("elevationtarget WallTopControlElevation TOP",
                                                                 "elevationtarget WallBottomControlElevation BOTTOM")).First
        Assert.Empty(s.Errors)
        ' 105 on TOP less a 0.75 coping cover is 104.25, which is 4.25 above the elevation of 100.
        AssertPoint(s, 0, 0, 4.25)
        ' BOTTOM at 97 gives -3, and the face connection 2 above it is 99, or -1.
        AssertPoint(s, 2, -0.4, -1)
        AssertPoint(s, 3, -0.4, -3)
    End Sub

    <Fact>
    Public Sub ConnectionSurfaceGivesTheFaceConnection()
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("elevationtarget WallTopControlElevation TOP", "surface WallConnectionSurface EG")).First
        Assert.Empty(s.Errors)
        AssertPoint(s, 0, 0, 4.25)
        ' EG at 99 sets the face connection at -1, and the bottom follows 2 lower at -3.
        AssertPoint(s, 2, -0.4, -1)
        AssertPoint(s, 3, -0.4, -3)
    End Sub

    <Fact>
    Public Sub TopProfileAloneHangsTheWallAndItsGroundCoverFromTheTop()
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("elevationtarget WallTopControlElevation TOP")).First
        Assert.Empty(s.Errors)
        AssertPoint(s, 0, 0, 4.25)
        ' With no bottom profile or surface, the face connection hangs the 10 height below the
        ' top: 4.25 − 10 = −5.75. The bottom is 2 lower at −7.75.
        AssertPoint(s, 2, -0.4, -5.75)
        AssertPoint(s, 3, -0.4, -7.75)
    End Sub

    <Fact>
    Public Sub BehindWallInsertionTakesTheTopProfileLessOneCopingCoverAndKeepsTheWallCodes()
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("param InsertionPoint 2", "param PadPointCode PAD", "elevationtarget WallTopControlElevation TOP",
                                                                 "elevationtarget WallBottomControlElevation BOTTOM")).First
        Assert.Empty(s.Errors)
        ' Inserted behind the wall, point 3 is the far face's top, 0.8 out at the same 4.25.
        AssertPoint(s, 3, 0.8, 4.25)
        ' The first six points are the wall's and keep RWall; the rest take the pad code given.
        Assert.All(s.Points.Take(6), Sub(p) Assert.Equal("RWall", p.Codes))
        Assert.All(s.Points.Skip(6), Sub(p) Assert.Equal("PAD", p.Codes))
    End Sub

    <Fact>
    Public Sub MirroredWallSamplesTheConnectionSurfaceOnItsOwnSide()
        ' SLOPE rises 1 a unit north, so 0.8 left of CL it is at 99.8.
        Dim s = SubassemblyRun.Run(Dll, Cls, {"ALIGNMENT CL 0,0 1000,0", "SURFACE SLOPE 99 0 1", "LAYER Make TOP", "LINE 0,-5,105 1000,-5,105", ""},
                                   InCorridor("param InsertionPoint 1", "param Side 1", "elevationtarget WallTopControlElevation TOP", "surface WallConnectionSurface SLOPE")).First
        Assert.Empty(s.Errors)
        ' SLOPE is sampled at the wall's own offset: 99.8 − 100 = −0.2. Sampled at CL it would
        ' give −1.
        AssertPoint(s, 3, -0.8, -0.2)
    End Sub

    <Fact>
    Public Sub TopProfileBelowTheConnectionSurfaceIsAnError()
        ' 105 less a 7 coping cover is 98, below EG at 99.
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("elevation 104", "elevationtarget WallTopControlElevation TOP", "surface WallConnectionSurface EG",
                                                                 "param WallCopingCover 7")).First
        Assert.Empty(s.Points)
        Assert.Contains(s.Errors, Function(e) e.Contains(":Top of Wall is below Face of Wall connection"))
    End Sub

    <Theory>
    <InlineData("WallHeight", "0", "Wall height must be larger than zero")>
    <InlineData("WallTopWidth", "-1", "Wall width must be larger than zero")>
    <InlineData("PadWidth", "0", "Pad width must be larger than zero")>
    <InlineData("PadWidth", "0.5", "Pad width less than wall width")>
    Public Sub BadSizesWarnAndDrawNothing(ByVal name As String, ByVal value As String, ByVal message As String)
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param " & name & " " & value).First
        Assert.Empty(s.Points)
        ' The single error's first word marks its severity.
        Assert.Equal("Warning", Assert.Single(s.Errors).Split(" "c)(0))
        Assert.Contains(message, s.Errors(0))
    End Sub
End Class

Imports Xunit

''' <summary>DrabeRa (precast noise wall with an optional pile) through acad's SUBASSEMBLY runner.</summary>
Public Class DrabeRaTests
    Private Const Dll As String = "DrabeRa.dll"
    Private Const Cls As String = "DrabeRa.DrabeRa"

    ''' <summary>
    ''' Runs the subassembly with no drawing commands and the given settings, and returns the first
    ''' station's result.
    ''' </summary>
    Private Shared Function Draw(ParamArray settings As String()) As SubassemblyRun.StationResult
        Return SubassemblyRun.Run(Dll, Cls, {}, settings).First
    End Function

    ''' <summary>
    ''' Formats each point as offset and elevation, rounded to four places with the invariant
    ''' culture so the expected strings do not depend on the machine's locale.
    ''' </summary>
    Private Shared Function Pts(ByVal s As SubassemblyRun.StationResult) As String()
        Return s.Points.Select(Function(p) Math.Round(p.Offset, 4).ToString(Globalization.CultureInfo.InvariantCulture) & " " &
                                           Math.Round(p.Elevation, 4).ToString(Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function

    <Fact>
    Public Sub NoiseWallWithPileDrawsWallAndPileShapes()
        Dim s = Draw("param WallHeightIndex 3", "param PileLengthIndex 0")
        Assert.Empty(s.Errors)
        ' Wall: 15 ft above a base at -cover (0.5417), 1 ft thick; pile: 9 ft long, 2 ft wide, from the same base.
        Assert.Equal({"0 -0.5417", "-0.5 -0.5417", "-0.5 14.4583", "0.5 14.4583", "0.5 -0.5417",
                      "0 -0.5417", "-1 -0.5417", "-1 -9.5417", "1 -9.5417", "1 -0.5417"}, Pts(s))
        Assert.Equal(10, s.Links.Count)
        Assert.Equal(2, s.Shapes.Count)
        Assert.Equal("Wall_System", s.Shapes(0).Codes)
        ' The pile shape uses points 5 to 9, the second five-point outline after the wall's.
        Assert.Equal({5, 6, 7, 8, 9}, s.Shapes(1).Points)
        Assert.Equal("Footing", s.Shapes(1).Codes)
        ' Only the pile's bottom carries the datum.
        Assert.Equal({7}, Enumerable.Range(0, s.Links.Count).Where(Function(i) s.Links(i).Codes.Contains("Datum")).ToArray())
    End Sub

    <Fact>
    Public Sub ShowPileOneHidesThePileAndTheWallBaseTakesTheDatum()
        ' With the pile hidden and a wall thickness of 2, the wall spans offsets -1 to 1. With no
        ' height index given, its top sits at -0.5417 + 12 = 11.4583.
        Dim s = Draw("param ShowPile 1", "param WallThickness 2")
        Assert.Equal({"0 -0.5417", "-1 -0.5417", "-1 11.4583", "1 11.4583", "1 -0.5417"}, Pts(s))
        Assert.Single(s.Shapes)
        ' With no pile, links 0 and 4 carry the datum.
        Assert.Equal({0, 4}, Enumerable.Range(0, s.Links.Count).Where(Function(i) s.Links(i).Codes.Contains("Datum")).ToArray())
    End Sub

    <Theory>
    <InlineData("0.5")>
    <InlineData("1.6")>
    Public Sub PileCoverOutOfRangeRecordsAnErrorAndDrawsNothing(ByVal cover As String)
        ' Both 0.5 and 1.6 are out of range, so exactly one error is recorded and no points are
        ' drawn.
        Dim s = Draw("param PileCover " & cover)
        Assert.Empty(s.Points)
        Assert.Contains("Pile cover must be", Assert.Single(s.Errors))
    End Sub

    <Fact>
    Public Sub UnknownIndexesKeepTwelveFootWallAndElevenFootPile()
        ' A negative cover passes by its size and sets the base at -1.
        Dim s = Draw("param WallHeightIndex 11", "param PileLengthIndex 13", "param PileCover -1")
        ' Indexes 11 and 13 fall back to a 12 ft wall and an 11 ft pile on a base at -1. The wall
        ' top is -1 + 12 = 11.
        Assert.Equal("-0.5 11", Pts(s)(2))
        ' The pile bottom is -1 - 11 = -12.
        Assert.Equal("-1 -12", Pts(s)(7))
    End Sub
End Class

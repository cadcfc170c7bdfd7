Imports Acad
Imports Xunit

''' <summary>
''' Type5 and Type4Option2 (traffic separators) through acad's SUBASSEMBLY runner: they register their parameters
''' with the TrafficSeparator defaults and draw nothing (neither has a draw step).
''' </summary>
Public Class SelmeTixTests
    ''' <summary>
    ''' Each test loads this assembly into the runner and names a class inside it.
    ''' </summary>
    Private Const Dll As String = "SelmeTix.dll"

    <Fact>
    Public Sub Type5RegistersSizeMarkedPointAndCodes()
        ' The parameter line overrides only SeparatorSize; every other parameter keeps its
        ' registered default.
        Dim r = SubassemblyRun.Run(Dll, "SelmeTix.Type5", {}, "param SeparatorSize 2")
        Assert.Empty(r.First.Errors)
        Assert.Empty(r.First.Points)
        ' The runner keeps the parameter state of its most recent run, read back here after Run
        ' returns.
        Dim state = CorridorRunner.LastState
        Assert.Equal(2, state.ParamsLong.Value("SeparatorSize"))
        Assert.Equal("", state.ParamsString.Value("MarkedPointName"))
        Assert.Equal("Top", state.ParamsString.Value("LinkCodeTop"))
        Assert.Equal("Datum", state.ParamsString.Value("LinkCodeDatum"))
        Assert.Equal("Barrier", state.ParamsString.Value("ShapeCodeTrafficSeparator"))
        ' Type5 registers no layer depths.
        Assert.False(state.ParamsDouble.Contains("FrictionCourseDepth"))
    End Sub

    <Fact>
    Public Sub Type4Option2AlsoRegistersTheLayerDepths()
        Dim r = SubassemblyRun.Run(Dll, "SelmeTix.Type4Option2", {}, "param BaseDepth 1")
        Assert.Empty(r.First.Errors)
        Assert.Empty(r.First.Points)
        Dim state = CorridorRunner.LastState
        ' With no override, SeparatorSize stays 0 here.
        Assert.Equal(0, state.ParamsLong.Value("SeparatorSize"))
        ' The last argument compares to six decimal places; the default friction course depth is
        ' 1/16.
        Assert.Equal(1.0 / 16.0, state.ParamsDouble.Value("FrictionCourseDepth"), 6)
        Assert.Equal(0.5, state.ParamsDouble.Value("PavementDepth"), 6)
        Assert.Equal(1.0, state.ParamsDouble.Value("BaseDepth"), 6)
        Assert.Equal("Barrier", state.ParamsString.Value("ShapeCodeTrafficSeparator"))
    End Sub
End Class

Imports Acad
Imports Autodesk.Civil.Runtime
Imports Xunit

''' <summary>
''' PELTELINLane and PELTELINLaneWithCG through acad's SUBASSEMBLY runner: they register their targets, inputs and
''' outputs and draw nothing (neither has a draw step).
''' </summary>
Public Class ZaldaVanTests
    ''' <summary>
    ''' Neither test needs a drawing, so each run gets an empty list and only parameter lines.
    ''' </summary>
    Private Const Dll As String = "ZaldaVan.dll"

    <Fact>
    Public Sub LaneRegistersTargetsInputsAndOutputsAndDrawsNothing()
        ' The slope and the safety-edge flag are given; everything else stays at its default.
        Dim r = SubassemblyRun.Run(Dll, "ZaldaVan.PELTELINLane", {}, "param Slope -0.03", "param hasSafetyEdgeInside 1")
        Dim s = r.First
        Assert.Empty(r.SetupErrors)
        Assert.Empty(s.Errors)
        ' Points and links stay empty because neither class has a draw step.
        Assert.Empty(s.Points)
        Assert.Empty(s.Links)
        ' Outputs share the inputs' names: what is given comes back.
        Assert.Equal(-0.03, s.Output("Slope"), 4)
        ' DepthBase was not given, so 0.667 is its default passed back out.
        Assert.Equal(0.667, s.Output("DepthBase"), 4)
        ' The outputs keep their registration order.
        Assert.Equal({"Slope", "DepthPavement1", "DepthPavement2", "DepthBase", "DepthSubBase"}, s.Outputs.Keys.ToArray())
        ' LastState holds the parameters registered by the most recent run, so it is read right
        ' after Run.
        Dim state = CorridorRunner.LastState
        Assert.Equal(4, state.ParamsLong.Value("TargetWidth"))
        Assert.Equal(5, state.ParamsLong.Value("TargetProfile"))
        ' The target and type settings are registered as long values.
        Assert.Equal(12, state.ParamsLong.Value("SuperElevationType"))
        Assert.Equal(1, state.ParamsLong.Value("hasSafetyEdgeInside"))
        Assert.Equal("Pave3", state.ParamsString.Value("CodeSafetyEdge"))
        ' Slope is both input and output, which is why the given -0.03 comes back.
        Assert.Equal(ParamAccessType.InOut, state.ParamsDouble.Item("Slope").Access)
    End Sub

    <Fact>
    Public Sub LaneWithCurbAndGutterRegistersTheCurbAndTheDropCurbTrigger()
        Dim r = SubassemblyRun.Run(Dll, "ZaldaVan.PELTELINLaneWithCG", {}, "param CurbType 1")
        Dim s = r.First
        Assert.Empty(s.Errors)
        Assert.Empty(s.Points)
        ' No slope was given, so -0.02 is the default returned.
        Assert.Equal(-0.02, s.Output("Slope"), 4)
        Dim state = CorridorRunner.LastState
        Assert.Equal(4, state.ParamsLong.Value("DropCurbTrigger"))
        ' The trigger is registered with a display name as well as its value of 4.
        Assert.Equal("Drop Curb Trigger Line", state.ParamsLong.Item("DropCurbTrigger").DisplayName)
        Assert.Equal(1, state.ParamsLong.Value("CurbType"))
        Assert.Equal(0.333, state.ParamsDouble.Value("WidthExtensionBaseOutside"), 4)
        Assert.Equal("Flowline_Gutter", state.ParamsString.Value("CodeGutter"))
        Assert.Equal("Curb", state.ParamsString.Value("CodeCurb"))
        ' DepthSubBase is output only, unlike the in-and-out Slope.
        Assert.Equal(ParamAccessType.Output, state.ParamsDouble.Item("DepthSubBase").Access)
    End Sub
End Class

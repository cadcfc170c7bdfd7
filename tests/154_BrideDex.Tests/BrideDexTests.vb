Imports Acad
Imports Xunit

''' <summary>BrideDex (conditional horizontal target) through acad's SUBASSEMBLY runner.</summary>
Public Class BrideDexTests
    Private Const Dll As String = "BrideDex.dll"
    Private Const Cls As String = "BrideDex.BrideDex"
    Private Shared ReadOnly NoDrawing As String() = {}
    ' Corridor along CL (east); the target: a line on layer EDGE 20 left of CL.
    Private Shared ReadOnly Drawing As String() = {"ALIGNMENT CL 0,0 1000,0", "LAYER Make EDGE", "LINE 0,20 1000,20", ""}

    ''' <summary>
    ''' The origin is at station 100, 5 left of CL at elevation 100, with the Target parameter bound
    ''' to layer EDGE. The EDGE line lies 20 from CL, so it is 15 from the origin. Extra commands
    ''' are appended after these.
    ''' </summary>
    Private Shared Function InCorridor(ParamArray more As String()) As String()
        Return {"mode corridor", "alignment CL", "station 100", "offset -5", "elevation 100", "offsettarget Target EDGE"}.Concat(more).ToArray()
    End Function

    ''' <summary>
    ''' Only TargetNotFound2 errors count, so a False result can still come with other messages such
    ''' as warnings.
    ''' </summary>
    Private Shared Function NotFound(ByVal s As SubassemblyRun.StationResult) As Boolean
        Return s.Errors.Any(Function(e) e.StartsWith("Error TargetNotFound2:"))
    End Function

    <Fact>
    Public Sub LayoutDrawsTheSampleLinkFromAHiddenOrigin()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param LayoutWidth 10", "param LayoutGrade 0.5").First
        Assert.Equal(2, s.Points.Count)
        ' Hidden state is read from the runner's last state, because the station result's points
        ' do not carry it.
        Assert.True(CorridorRunner.LastState.Points(0).IsHidden)
        ' Type 1 falls: 10 across, 10 × 0.5 down.
        Assert.Equal(10.0, s.Points(1).Offset, 4)
        ' 10 across at grade 0.5 gives 10 × 0.5 = 5 down, i.e. -5.
        Assert.Equal(-5.0, s.Points(1).Elevation, 4)
        Assert.Equal({0, 1}, Assert.Single(s.Links).Points)
        ' Even a valid layout records this one informational warning.
        Assert.Equal({"Info WarningMessage: (PELTELINConditionalHorizontalTarget)"}, s.Errors)
    End Sub

    <Fact>
    Public Sub LayoutTypeZeroRisesAndSideOneMirrors()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param Type 0", "param Side 1").First
        ' With defaults, Type 0 rises 12 over 12 across, and Side 1 negates the offset to -12.
        Assert.Equal(-12.0, s.Points(1).Offset, 4)
        Assert.Equal(12.0, s.Points(1).Elevation, 4)
    End Sub

    <Fact>
    Public Sub ZeroLayoutWidthIsRecordedAndTheDefaultDrawn()
        Dim s = SubassemblyRun.Run(Dll, Cls, NoDrawing, "param LayoutWidth 0").First
        ' The zero width is recorded as an error, yet the link is still drawn with the default
        ' width of 12.
        Assert.Contains("Error InvalidValueForParameter2: Layout Width (BrideDex)", s.Errors)
        Assert.Equal(12.0, s.Points(1).Offset, 4)
    End Sub

    <Fact>
    Public Sub TargetWithinTheRangePassesTypeOne()
        ' The target lies 20 from CL, inside the range 15 to 25, so type 1 passes with no errors
        ' and draws no points in corridor mode.
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("param MinimumDistance 15", "param MaximumDistance 25")).First
        Assert.Empty(s.Errors)
        Assert.Empty(s.Points)
    End Sub

    <Fact>
    Public Sub TargetOutsideTheRangeIsNotFoundForTypeOne()
        Assert.True(NotFound(SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("param MaximumDistance 10")).First))
    End Sub

    <Fact>
    Public Sub TypeZeroReportsOnlyATargetWithinTheRange()
        ' Type 0 inverts type 1: it reports the target found inside the default range as not
        ' found, and stays quiet once MaximumDistance 10 puts the target outside the range.
        Assert.True(NotFound(SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("param Type 0")).First))
        Assert.False(NotFound(SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("param Type 0", "param MaximumDistance 10")).First))
    End Sub

    <Fact>
    Public Sub ReferenceFromTheCurrentOffsetMeasuresFromThere()
        ' From CL the target is 20 away; from the current offset (-5) it is 15.
        Assert.False(NotFound(SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("param MinimumDistance 18")).First))
        ' From CL, 20 ≥ 18 passes. With ReferenceFromAlignment 0 the distance is measured from the
        ' offset of -5, giving 15 < 18, so the target is not found.
        Assert.True(NotFound(SubassemblyRun.Run(Dll, Cls, Drawing, InCorridor("param MinimumDistance 18", "param ReferenceFromAlignment 0")).First))
    End Sub

    <Fact>
    Public Sub UnassignedTargetIsNotFoundOnlyForTypeOne()
        ' No offset target is bound here, so type 1 reports it as not found, while type 0 records
        ' no error at all.
        Dim corridor = {"mode corridor", "alignment CL", "station 100"}
        Assert.True(NotFound(SubassemblyRun.Run(Dll, Cls, Drawing, corridor).First))
        Assert.Empty(SubassemblyRun.Run(Dll, Cls, Drawing, corridor.Concat({"param Type 0"}).ToArray()).First.Errors)
    End Sub
End Class

Imports Xunit

''' <summary>RalroVel2 (link from the origin to a marked point) through acad's SUBASSEMBLY runner.</summary>
Public Class RalroVel2Tests
    ''' <summary>
    ''' Runs the RalroVel2 subassembly through SubassemblyRun against a drawing with one straight
    ''' alignment. Each test reads back the first result's points, links, shapes, outputs and
    ''' errors. Corridor builds corridor-mode input at station 300 with one marked point, and each
    ''' test appends its own param lines.
    ''' </summary>
    Private Const Dll As String = "RalroVel.dll"
    Private Const Cls As String = "RalroVel.RalroVel2"
    Private Shared ReadOnly Drawing As String() = {"ALIGNMENT CL 0,0 1000,0"}

    ' Marked point MP1 at station 300, offset -12 (12 left of CL), elevation 105.
    Private Shared Function Corridor(ParamArray more As String()) As String()
        ' The origin elevation of 100 is why the marked point's 105 comes back as an elevation of
        ' 5, and why the slope is 5 over 12.
        Return {"mode corridor", "alignment CL", "station 300", "elevation 100", "point MP1 300 -12 105"}.Concat(more).ToArray()
    End Function

    <Fact>
    Public Sub LinksTheOriginToTheMarkedPointAndClosesAThinShape()
        ' The name is given in lower case and still finds MP1, so the lookup ignores case.
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, Corridor("param MarkedPointName mp1")).First
        Assert.Empty(s.Errors)
        Assert.Equal(4, s.Points.Count)
        Assert.Equal(-12.0, s.Points(1).Offset, 4)
        Assert.Equal(5.0, s.Points(1).Elevation, 4)
        ' The second shape point sits 0.001 below the marked point, so the closed shape is thin
        ' rather than flat.
        Assert.Equal(4.999, s.Points(2).Elevation, 4)
        Assert.Equal("Top,Datum", s.Links(0).Codes)
        Assert.Equal({0, 1}, s.Links(0).Points)
        Assert.Single(s.Shapes)
        Assert.Equal(0.0, s.Output("Begin Offset"), 4)
        Assert.Equal(100.0, s.Output("Begin Elevation"), 4)
        Assert.Equal(-12.0, s.Output("End Offset"), 4)
        Assert.Equal(5.0, s.Output("End Elevation"), 4)
        ' A rise of 5 over a run of 12 is 0.41667, which rounds to 0.4167.
        Assert.Equal(0.4167, s.Output("Link Slope"), 4)
    End Sub

    <Fact>
    Public Sub OmitLinkDrawsOnlyTheTwoPoints()
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, Corridor("param MarkedPointName MP1", "param OmitLink 1")).First
        Assert.Equal(2, s.Points.Count)
        Assert.Empty(s.Links)
        Assert.Empty(s.Shapes)
        ' The outputs are still reported when no link is drawn.
        Assert.Equal(0.4167, s.Output("Link Slope"), 4)
    End Sub

    <Fact>
    Public Sub MissingMarkedPointRecordsNoSuchPoint()
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, Corridor("param MarkedPointName Nope")).First
        Assert.Single(s.Points)
        ' The missing name is echoed in upper case.
        Assert.Equal({"Error NoSuchPoint: NOPE (RalroVel2)"}, s.Errors)
    End Sub

    <Fact>
    Public Sub LayoutModeOnlyWarns()
        ' Without a mode corridor line the run stays in layout mode, so nothing is drawn.
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, "param MarkedPointName MP1").First
        Assert.Empty(s.Points)
        Assert.Equal({"Warning StringParameterException:"}, s.Errors)
    End Sub
    <Fact>
    Public Sub AStepThatThrowsIsRecordedOnTheCorridorState()
        ' No baseline: opening the alignment fails inside the draw step; the template records it as an error.
        Dim s = SubassemblyRun.Run(Dll, Cls, Drawing, "mode corridor", "station 300", "point MP1 300 -12 105", "param MarkedPointName MP1").First
        ' Only the origin point is drawn before the step fails.
        Assert.Single(s.Points)
        Assert.Equal({"Error -2147221503: NullObjectId (Autodesk.Host)"}, s.Errors)
    End Sub
End Class

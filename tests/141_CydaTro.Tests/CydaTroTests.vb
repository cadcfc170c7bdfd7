Imports System.IO
Imports Xunit

''' <summary>
''' CydaTro (existing pavement cross-slope report) through acad's SUBASSEMBLY runner, over the stations of a region.
''' The drawing is made in a temporary folder, where the report is written beside it.
''' </summary>
Public Class CydaTroTests
    Implements IDisposable

    Private Const Dll As String = "CydaTro.dll"
    Private Const Cls As String = "CydaTro.CydaTro"
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "CydaTro" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ' CL runs north, so the cross section runs east (right is +x). EG rises 1% to the east from 100. Pavement
    ' edges 12 either side of CL, a lane line on CL (and any extra lines given).
    Private Function Drawing(ParamArray more As String()) As String()
        Return {"NEW " & Path.Combine(folder, "site.dwg"), "ALIGNMENT CL 0,0 0,1000", "SURFACE EG 100 0.01",
                "LAYER Make PavtAsphalt_ep", "LINE 12,0 12,1000", "", "LINE -12,0 -12,1000", "",
                "LAYER Make LaneLine_ep", "LINE 0,0 0,1000", ""}.Concat(more).ToArray()
    End Function

    Private Shared Function Region(ByVal stations As String, ParamArray more As String()) As String()
        Return {"mode corridor", "alignment CL", stations, "elevation 100", "surface TargetSurface EG",
                "corridor C1", "assembly A1", "param RoundingDecimalPoints 3",
                "param GeometryLogFilename .\@corr\@sa_SlopeReport.csv"}.Concat(more).ToArray()
    End Function

    <Fact>
    Public Sub SlopesAtEachStationAndTheReportBesideTheDrawingAtTheRegionEnd()
        Dim r = SubassemblyRun.Run(Dll, Cls, Drawing(), Region("stations 100 200 50"))
        Assert.Equal(3, r.Stations.Count)
        For Each s In r.Stations
            ' Edge, lane line, edge: two links on the surface, each with its own two points.
            Assert.Equal(4, s.Points.Count)
            Assert.Equal(-12.0, s.Points(0).Offset, 4)
            Assert.Equal(-0.12, s.Points(0).Elevation, 4)
            Assert.Equal(0.12, s.Points(3).Elevation, 4)
            Assert.Equal({"Top", "Top"}, s.Links.Select(Function(l) l.Codes).ToArray())
        Next
        Assert.Empty(r.Stations(0).Errors)
        Assert.Empty(r.Stations(1).Errors)
        ' Named from the corridor and the class, with the region's stations; one row a station, slopes read outward.
        Dim report = Path.Combine(folder, "C1", "CydaTro_SlopeReport-100-200.csv")
        Assert.True(File.Exists(report), r.Text)
        Assert.Equal({"Corridor Name: C1", "Baseline Alignment: CL", "Station Range: 1+00.00 to 2+00.00", " ",
                      "1+00.00,-0.01,0.01,", "1+50.00,-0.01,0.01,", "2+00.00,-0.01,0.01,"}, File.ReadAllLines(report))
    End Sub

    <Fact>
    Public Sub LaneLineWithinToleranceOfAnEdgeDropsTheEdge()
        Dim r = SubassemblyRun.Run(Dll, Cls, Drawing("LINE 11.5,0 11.5,1000", ""), Region("station 100", "param DrawLinks 0"))
        Assert.Empty(r.First.Points)
        ' The lane line 0.5 inside the right edge stands for it: two slopes (edge, CL, line), not three.
        Assert.Equal({"1+00.00,-0.01,0.01,"}, File.ReadAllLines(Path.Combine(folder, "C1", "CydaTro_SlopeReport-100-100.csv")).Skip(4).ToArray())
    End Sub

    <Fact>
    Public Sub SearchLimitsNarrowTheScanAndAnOddEdgeCountIsAWarning()
        Dim r = SubassemblyRun.Run(Dll, Cls, Drawing("LAYER Make SearchLimit", "LINE -5,0 -5,1000", "", "LINE 20,0 20,1000", ""),
                                   Region("station 150", "param UseSearchLimits 1"))
        Dim s = r.Stations(0)
        Assert.Empty(s.Points)
        Assert.Contains("Warning ScanCorrupt: Odd number of lane edges detected (1), (Existing Lane Slope)", s.Errors)
    End Sub

    <Fact>
    Public Sub WithoutTargetSurfaceNothingIsDrawnOrReported()
        Dim r = SubassemblyRun.Run(Dll, Cls, Drawing(), {"mode corridor", "alignment CL", "station 100", "corridor C1", "assembly A1"})
        Assert.Empty(r.First.Points)
        Assert.Equal({"Error SurfaceTargetIsMissing: TargetSurface (CydaTro)"}, r.First.Errors)
        Assert.False(Directory.Exists(Path.Combine(folder, "C1")))
    End Sub
End Class

Imports Xunit

Friend Module Shared092
    Public Const Dll As String = "BrataVan.dll"
    Public ReadOnly NoDrawing As String() = {}

    Public Sub AssertPoint(ByVal s As SubassemblyRun.StationResult, ByVal i As Integer, ByVal offset As Double, ByVal elevation As Double)
        Assert.Equal(offset, s.Points(i).Offset, 4)
        Assert.Equal(elevation, s.Points(i).Elevation, 4)
    End Sub

    ''' <summary>A corridor along CL (east from the origin) at the given station, origin elevation 100.</summary>
    Public Function Corridor(ByVal station As Double, ParamArray more As String()) As String()
        Return {"mode corridor", "alignment CL", "station " & station.ToString(Globalization.CultureInfo.InvariantCulture), "elevation 100"}.Concat(more).ToArray()
    End Function
End Module

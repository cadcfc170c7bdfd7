Imports System.IO
Imports Xunit

Public Class QCInspectorTests
    Implements IDisposable

    Private ReadOnly inst As New Installed
    Private ReadOnly host As Runner = inst.Host
    Private ReadOnly proj As String
    Private ReadOnly dwg As String
    Private ReadOnly ids() As String

    Public Sub New()
        proj = Path.Combine(inst.Root, "proj")
        dwg = Path.Combine(proj, "roadway", "DSGNRD01.dwg")
        ids = host.MakeDrawing(dwg)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        inst.Dispose()
    End Sub

    <Fact>
    Public Sub QCQuick_ListsErrorsInTheGrid()
        host.Run("OPEN " & dwg)
        Dim out As String = host.Run("QCQuick")
        Assert.Contains("QC Scanning File", out)
        Assert.Null(host.LastError)
        Dim rows() As String = host.GridRows()
        Assert.Equal(3, rows.Length)
        Assert.Contains("Model|LINE (RoadCL)||1|||RoadCL", rows)
        Assert.Contains("Model|LINE (Junk)|Junk||||Junk", rows)
        Assert.Contains("Model|LINE [Block sub-object] (Junk)|Junk||||Junk", rows)
        ' 3 errors in 5 entities: 40%, below the 90% pass mark.
        Assert.Contains("QC Compliance: 40%", host.GridLabel("lblStatus"))
        Assert.Contains("Failed", host.GridLabel("lblCritical"))
        Assert.Equal("Rule: PLANRD", host.GridLabel("LabelRulename"))
        ' The scan's transaction is not committed: the exploded block pieces are gone again.
        Assert.DoesNotContain("[Block", host.Run("LIST"))
        host.CloseGrid()
    End Sub

    <Fact>
    Public Sub Grid_FixSymbology_FixLayer_ZoomTo()
        host.Run("OPEN " & dwg)
        host.Run("QCQuick")
        ' Row order is the scan order: red line on RoadCL, line on Junk, the block piece.
        host.GridMenu(0, "menuItemFixSymbology_Click")
        Assert.Equal("RoadCL|BYLAYER|ByLayer", host.EntityState(ids(1)))
        Assert.Equal(2, host.GridRows().Length)

        host.GridMenu(0, "menuitemZoomTo_Click")
        ' The Junk line runs from (100,100) to (140,110): centred there, 20% wider than its 40 units.
        Assert.Equal("120,105 48", host.CurrentViewCenter())

        host.GridMenu(0, "menuItemFixLayer_Click", layerItem:="RoadEOP")
        Assert.Equal("RoadEOP|BYLAYER|ByLayer", host.EntityState(ids(2)))
        Assert.Single(host.GridRows())
        Assert.Contains("QC Compliance: 80%", host.GridLabel("lblStatus"))
        host.CloseGrid()
    End Sub

    <Fact>
    Public Sub Grid_CreateException_IsWrittenAndExcusesTheNextScan()
        host.Run("OPEN " & dwg)
        host.Run("QCQuick")
        host.GridMenu(1, "CreateExceptionToolStripMenuItem_Click", exceptionName:="JunkOK")
        host.CloseGrid()
        Dim csv As String = Path.Combine(proj, "roadway\eng_data\PLANRD_exception.csv")
        Assert.Equal("JunkOK,Allowed JunkOK,Junk,BYLAYER,ByLayer,ByLayer", File.ReadAllText(csv).Trim)
        host.Run("QCQuick")
        ' Both Junk entities (the line and the block piece) are now excused.
        Assert.Equal({"Model|LINE (RoadCL)||1|||RoadCL"}, host.GridRows())
        host.CloseGrid()
    End Sub
End Class

Imports System.IO
Imports Xunit

''' <summary>
''' Drives the installed QC Inspector plug-in through acad's session in its own application domain
''' and checks its commands, results grid, fix and exception menus, project and batch reports, and
''' close-time check. xUnit makes a new instance for each test, so each test gets a fresh install
''' under a temp folder, a fresh session and a freshly saved proj/roadway/DSGNRD01.dwg, all torn
''' down in Dispose. That drawing holds five checked entities with three errors, which is where the
''' 3 grid rows and the 40% figures come from. The grid tests end by closing the modeless grid with
''' CloseGrid.
''' </summary>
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
        ' The handles come back in line order: RoadCL by-layer, RoadCL red, Junk, then RoadEOP
        ' dashed.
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
        ' LastError is Nothing when the session recorded no error for the command.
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
        ' Fixing row 0, the red RoadCL line, resets its colour to BYLAYER and removes its row.
        Assert.Equal("RoadCL|BYLAYER|ByLayer", host.EntityState(ids(1)))
        Assert.Equal(2, host.GridRows().Length)

        ' Row 0 is now the Junk line, because the fixed row is gone.
        host.GridMenu(0, "menuitemZoomTo_Click")
        ' The Junk line runs from (100,100) to (140,110): centred there, 20% wider than its 40 units.
        Assert.Equal("120,105 48", host.CurrentViewCenter())

        ' layerItem picks the combo entry starting with "RoadEOP ", and OK moves the Junk line
        ' there. That leaves only the block piece: 1 error in 5 entities is 80%.
        host.GridMenu(0, "menuItemFixLayer_Click", layerItem:="RoadEOP")
        Assert.Equal("RoadEOP|BYLAYER|ByLayer", host.EntityState(ids(2)))
        Assert.Single(host.GridRows())
        Assert.Contains("QC Compliance: 80%", host.GridLabel("lblStatus"))
        host.CloseGrid()
    End Sub

    ' OK in the layer dialog with no layer picked changes nothing and says so.
    <Fact>
    Public Sub Grid_FixLayer_WithNoLayerPicked_ChangesNothing()
        host.Run("OPEN " & dwg)
        host.Run("QCQuick")
        ' No combo entry starts with "NoSuchLayer ", so OK is clicked with nothing picked.
        host.GridMenu(1, "menuItemFixLayer_Click", layerItem:="NoSuchLayer")
        Assert.Contains("No layer selected, no entities modified", host.Messages)
        Assert.Equal("Junk|BYLAYER|ByLayer", host.EntityState(ids(2)))
        Assert.Equal(3, host.GridRows().Length)
        host.CloseGrid()
    End Sub

    <Fact>
    Public Sub Grid_CreateException_IsWrittenAndExcusesTheNextScan()
        host.Run("OPEN " & dwg)
        host.Run("QCQuick")
        ' Row 1 is the Junk line, and the exception dialog gets the name JunkOK and the
        ' description "Allowed JunkOK".
        host.GridMenu(1, "CreateExceptionToolStripMenuItem_Click", exceptionName:="JunkOK")
        host.CloseGrid()
        ' The file sits in the drawing's eng_data folder and is named after PLANRD, the rule shown
        ' in the grid label.
        Dim csv As String = Path.Combine(proj, "roadway\eng_data\PLANRD_exception.csv")
        Assert.Equal("JunkOK,Allowed JunkOK,Junk,BYLAYER,ByLayer,ByLayer", File.ReadAllText(csv).Trim)
        ' The rescan runs on the drawing that is still open, without a new OPEN.
        host.Run("QCQuick")
        ' Both Junk entities (the line and the block piece) are now excused.
        Assert.Equal({"Model|LINE (RoadCL)||1|||RoadCL"}, host.GridRows())
        host.CloseGrid()
    End Sub

    <Fact>
    Public Sub QCCheck_AndTheCloseCheck_StopQC_StartQC()
        host.Run("OPEN " & dwg)
        Dim out As String = host.Run("QCCheck")
        Assert.Null(host.LastError)
        ' All five entities are counted in model space.
        Assert.Contains("Scanning Layout: *Model_Space: 5 of 5", out)
        ' Closing a saved drawing runs the same summary check.
        Assert.Contains("Scanning Layout: *Model_Space", host.Run("CLOSE"))
        ' StopQC turns the close-time check off until StartQC turns it back on, and each CLOSE
        ' shows which state holds.
        host.Run("StopQC")
        host.Run("OPEN " & dwg)
        Assert.DoesNotContain("Scanning", host.Run("CLOSE"))
        host.Run("StartQC")
        host.Run("OPEN " & dwg)
        Assert.Contains("Scanning Layout: *Model_Space", host.Run("CLOSE"))
    End Sub

    <Fact>
    Public Sub QCProject_WritesTheProjectReport()
        ' QCProject accepts only a folder that holds _meta_info, as the rejection test shows.
        Directory.CreateDirectory(proj & "\_meta_info")
        host.QCProject(proj)
        Dim report As String = File.ReadAllText(proj & "\_meta_info\ProjectQCReport-Autodesk.txt")
        Assert.Contains("DSGNRD01.dwg", report)
        Assert.Contains("QC Status: Failed (<90%)", report)
        Assert.Contains("Compliance: 40% (3 error(s) out of 5 entities checked)", report)
    End Sub

    ' A scan cancelled on its progress form writes no report, and the next scan runs in full.
    <Fact>
    Public Sub QCProject_AfterACancelledScan_TheNextScanWritesTheReport()
        Directory.CreateDirectory(proj & "\_meta_info")
        For i As Integer = 2 To 6
            ' Five more drawings, DSGNRD02 to DSGNRD06, join DSGNRD01 in the project.
            host.MakeDrawing(Path.Combine(proj, "roadway", "DSGNRD0" & i & ".dwg"))
        Next
        Dim report As String = proj & "\_meta_info\ProjectQCReport-Autodesk.txt"
        host.QCProject(proj, cancel:=True)
        Assert.False(File.Exists(report))
        host.QCProject(proj)
        ' The last drawing appearing in the report shows that the second scan covered all six.
        Assert.Contains("DSGNRD06.dwg", File.ReadAllText(report))
    End Sub

    <Fact>
    Public Sub QCProject_RejectsAFolderWithoutMetaInfo()
        ' No _meta_info folder is made here.
        host.QCProject(proj)
        Assert.Contains("The selected folder is not a valid project folder: no _meta_info folder detected", host.Messages)
    End Sub

    <Fact>
    Public Sub QCBatch_WritesTheBatchReport()
        Dim report As String = Path.Combine(inst.Root, "batch.txt")
        ' The picker starts in the active drawing's folder, found by a backslash in its name (an
        ' unsaved drawing starts at the shared desktop, which Mono does not name).
        Dim start As String = inst.Root & "/work\start.dwg"
        host.MakeDrawing(start)
        host.Run("OPEN " & start)
        ' The undetailed report goes to a file outside proj.
        host.QCBatch(proj, report, False)
        Dim text As String = File.ReadAllText(report)
        Assert.Contains("DSGNRD01.dwg", text)
        Assert.Contains("Compliance: 40%", text)
    End Sub

    <Fact>
    Public Sub QCFilename_QCVersion_GetObjectID()
        host.Run("OPEN " & dwg)
        host.Run("QCFilename")
        Assert.Contains(host.Messages, Function(m) m.StartsWith("Original Filename: " & dwg))
        Assert.Contains("QC Inspector Version: ", host.Run("QCVersion"))
        Assert.Contains(host.Messages, Function(m) m.StartsWith("QCInspector Suite version: "))
        ' The handle of the first line is queued as the answer to GetObjectID's prompt.
        Assert.Contains("AcDbLine: LINE", host.Run("GetObjectID", ids(0)))
    End Sub

    <Fact>
    Public Sub QCQuick_WrongDisciplineFolder_StillListsButFails()
        Dim other As String = Path.Combine(proj, "drainage", "DSGNRD02.dwg")
        ' This drawing has the same five entities, but it is saved under drainage rather than
        ' roadway.
        host.MakeDrawing(other)
        host.Run("OPEN " & other)
        host.Run("QCQuick")
        Assert.Equal("QC Status: Failed (file not located in correct discipline folder)", host.GridLabel("lblCritical"))
        ' The wrong folder fails the status, but the grid still lists the same three errors.
        Assert.Equal(3, host.GridRows().Length)
        host.CloseGrid()
    End Sub
End Class

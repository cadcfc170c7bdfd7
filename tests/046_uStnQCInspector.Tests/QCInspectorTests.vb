Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Bentley.Host
Imports Ustation
Imports uStnQCInspector
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The QC inspector add-in loaded into ustation.exe over a design file PLANRD01.dgn (rule PLANRD of 070's standards
''' data) in a Roadway folder: one line on RoadCL drawn ByLevel (passes), one on RoadCL with its own symbology and one
''' on a level the rule does not hold (both fail), so the compliance is 33 %.
''' </summary>
Public Class QCInspectorTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID-named temp directory per test instance, deleted with everything in it by
    ''' Dispose.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "ustnqc-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The design sits in a folder named Roadway; the QC check reports a file elsewhere as outside
    ''' its discipline folder, as the Misc test shows.
    ''' </summary>
    Private ReadOnly roadway As String
    ''' <summary>
    ''' The file name PLANRD01 is what ties the design to rule PLANRD; NOTES.dgn finds no rule.
    ''' </summary>
    Private ReadOnly design As String

    Private Shared ReadOnly Property AddIn As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CONNECTQCInspector.dll")
        End Get
    End Property

    Public Sub New()
        roadway = Path.Combine(dir, "Roadway")
        ' CreateDirectory also creates the per-test directory above it.
        Directory.CreateDirectory(roadway)
        design = Path.Combine(roadway, "PLANRD01.dgn")
        Ustation.Ustation.Reset()
        ' Key-ins, in order: a new file, three levels, two lines on RoadCL (elements 0 and 1),
        ' then one on Bogus (element 2). RoadEOP holds no element and is the target of the
        ' fix-level test.
        Ustation.Ustation.Run("file new """ & design & """", "level create RoadCL", "level create Bogus",
                              "level create RoadEOP", "active level RoadCL", "place line 0,0 10,0", "place line 0,5 10,5",
                              "active level Bogus", "place line 0,10 10,10")
        ' Only the first line is set to color and weight -1 with style ByLevel, so it passes the
        ' rule while the second line keeps its own symbology and fails.
        Dim first As ElementData = HostRuntime.ActiveModel.Elements(0)
        first.Values("color") = "-1"
        first.Values("weight") = "-1"
        first.Values("style") = "ByLevel"
        ' The file is saved with these values before the standards data path and close-time
        ' variable are defined, and the add-in is loaded only after both definitions.
        Ustation.Ustation.Run("file save",
                              "define PELTELIN_STANDARDSDATA " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "standardsdata"),
                              "define QCInspectorCloseTime 1",
                              "mdl load """ & AddIn & """")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' OpenForms is copied with ToList first, because disposing a form removes it from the
        ' collection being walked. Forms the tests leave open, such as grids or popups, are
        ' disposed before Reset.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
        Ustation.Ustation.Reset()
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function OpenForm(Of T As Form)() As T
        ' Single throws when none or more than one form of the type is open, so each use also
        ' checks there is exactly one.
        Return Application.OpenForms.OfType(Of T)().Single()
    End Function

    ''' <summary>Runs the key-ins while another thread notes the message of each timed popup shown.</summary>
    Private Shared Function Popups(ByVal ParamArray keyins() As String) As List(Of String)
        Dim seen As New List(Of String)
        ' The watcher reads the flag with Volatile.Read, so it sees the False set after Run
        ' returns.
        Dim running As Boolean = True
        Dim watcher As New Thread(Sub()
                                      While Volatile.Read(running)
                                          Try
                                              ' Popup texts are polled every 20 ms and kept once
                                              ' each; the lock guards the list the watcher fills.
                                              ' An InvalidOperationException, as when the form
                                              ' collection changes mid-walk, skips that pass and
                                              ' the next poll tries again.
                                              For Each f As frmClosing In Application.OpenForms.OfType(Of frmClosing)().ToList()
                                                  SyncLock seen
                                                      If Not seen.Contains(ModalDriver.Field(Of Label)(f, "_lblMessage").Text) Then seen.Add(ModalDriver.Field(Of Label)(f, "_lblMessage").Text)
                                                  End SyncLock
                                              Next
                                          Catch ex As InvalidOperationException
                                          End Try
                                          Thread.Sleep(20)
                                      End While
                                  End Sub)
        watcher.Start()
        Dim output As String = Ustation.Ustation.Run(keyins)
        running = False
        ' Join waits for the watcher's last pass, so the returned list is complete and no longer
        ' written to.
        watcher.Join()
        Assert.DoesNotContain("Key-in failed", output)
        Return seen
    End Function

    <Fact>
    Public Sub QCQuick_ShowsTheFailingElementsInTheResultsGrid()
        Dim output As String = Ustation.Ustation.Run("uStnQCInspector QCQuick")
        Assert.DoesNotContain("Key-in failed", output)
        Using grid As frmDataGridView = OpenForm(Of frmDataGridView)()
            ' Two of the three lines fail, so the grid has two rows.
            Assert.Equal(2, ModalDriver.Field(Of DataGridView)(grid, "_DataGridView1").Rows.Count)
            Dim rows = ModalDriver.Field(Of DataGridView)(grid, "_DataGridView1").Rows.Cast(Of DataGridViewRow)().ToList()
            ' Column 2 is the level column: the row with a level is the Bogus line, and the row
            ' with an empty level is the symbology failure.
            Assert.Equal("Bogus", rows.Single(Function(r) CStr(r.Cells(2).Value) <> "").Cells(2).Value)
            Dim symbology As DataGridViewRow = rows.Single(Function(r) CStr(r.Cells(2).Value) = "")
            ' Columns 3 and 4 are the failing line's color and weight, both 0.
            Assert.Equal("0", symbology.Cells(3).Value)
            Assert.Equal("0", symbology.Cells(4).Value)
            Assert.Equal("Rule: PLANRD", ModalDriver.Field(Of Label)(grid, "_LabelRulename").Text)
            Assert.StartsWith("QC Status: Failed", ModalDriver.Field(Of Label)(grid, "_lblCritical").Text)
            ' All three elements are counted as scanned, not just the two failing ones.
            Assert.Equal(3, grid.totalEntities)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheDesignFile_ShowsTheComplianceInTheTimedPopup()
        ' Opening another file closes PLANRD01.dgn, and its popup reports 1 of 3 elements passing,
        ' shown as 33%.
        Dim seen As List(Of String) = Popups("file new """ & Path.Combine(roadway, "other.dgn") & """")
        Assert.Contains(seen, Function(m) m.Contains("PLANRD01.dgn") AndAlso m.Contains("Compliance: 33%"))
    End Sub

    <Fact>
    Public Sub QCCheck_OnAFileNoRuleCovers_ReportsTheInvalidName()
        Ustation.Ustation.Run("file new """ & Path.Combine(roadway, "NOTES.dgn") & """", "place line 0,0 1,1")
        Dim seen As List(Of String) = Popups("uStnQCInspector QCCheck")
        Assert.Contains(seen, Function(m) m.StartsWith("Invalid filename:") AndAlso m.Contains("No matching rule file"))
    End Sub

    <Fact>
    Public Sub QCCheck_OutsideTheDisciplineFolder_ReportsTheFolder()
        ' PLANRD02 matches rule PLANRD, but its Misc folder is not the discipline folder.
        Dim elsewhere As String = Path.Combine(dir, "Misc")
        Directory.CreateDirectory(elsewhere)
        Ustation.Ustation.Run("file new """ & Path.Combine(elsewhere, "PLANRD02.dgn") & """", "level create RoadCL", "active level RoadCL", "place line 0,0 1,1")
        Dim seen As List(Of String) = Popups("uStnQCInspector QCCheck")
        Assert.Contains(seen, Function(m) m.StartsWith("File not located in proper discipline folder"))
    End Sub

    <Fact>
    Public Sub QCQuick_WithEveryElementPassing_ReportsFullCompliance()
        Dim elements As List(Of ElementData) = HostRuntime.ActiveModel.Elements
        ' Removing from the end down to index 1 keeps the remaining indices valid and leaves only
        ' element 0, the ByLevel line.
        For i As Integer = elements.Count - 1 To 1 Step -1
            elements.RemoveAt(i)
        Next
        Using driver As New ModalDriver()
            Dim output As String = Ustation.Ustation.Run("uStnQCInspector QCQuick")
            Assert.DoesNotContain("Key-in failed", output)
            ' With one element scanned and passing, the result comes as a message (100%) and no
            ' results grid is opened.
            Assert.Contains(driver.Messages, Function(m) m.Contains("Compliance: 100%") AndAlso m.Contains("Number of Elements Scanned: 1"))
        End Using
        Assert.Empty(Application.OpenForms.OfType(Of frmDataGridView)())
    End Sub

    <Fact>
    Public Sub Export_WritesTheGridRowsToQCQuickResults()
        Ustation.Ustation.Run("uStnQCInspector QCQuick")
        ' The written file is then opened through the desktop, which is missing here: its message box is answered.
        Using grid As frmDataGridView = OpenForm(Of frmDataGridView)(), driver As New ModalDriver()
            ' The click runs inside the driver's scope, so the message box raised after writing is
            ' answered.
            ModalDriver.Field(Of Button)(grid, "_ButtonExport").PerformClick()
        End Using
        Dim lines() As String = File.ReadAllLines(Path.Combine(roadway, "QCQuickResults.csv"))
        Assert.Equal("Model,Element Type,Level,Color,Weight,Linestyle,Feature,ElementID", lines(0))
        ' One header line plus the two failing rows gives three lines.
        Assert.Equal(3, lines.Length)
    End Sub

    <Fact>
    Public Sub Translate_ShowsTheLevelTranslationGrid()
        Dim output As String = Ustation.Ustation.Run("uStnQCInspector Translate")
        Assert.DoesNotContain("Key-in failed", output)
        Using grid As frmTranslationGridView = OpenForm(Of frmTranslationGridView)()
            Dim rows As DataGridViewRowCollection = ModalDriver.Field(Of DataGridView)(grid, "_DataGridView1").Rows
            ' Only the Bogus line's level is missing from the rule, so the translation grid has
            ' one row.
            Assert.Equal(1, rows.Count)
            Assert.Equal("Bogus", rows(0).Cells(2).Value)
            Assert.Equal("PLANRD", grid.rulefilename)
        End Using
    End Sub

    Private Shared Sub PickAll(ByVal picker As frmFolderPicker, ByVal report As String)
        ModalDriver.Field(Of Button)(picker, "_btnAddAllFiles").PerformClick()
        ModalDriver.Field(Of TextBox)(picker, "_txtReportName").Text = report
        ModalDriver.Field(Of Button)(picker, "_OK_Button").PerformClick()
    End Sub

    <Fact>
    Public Sub QCBatch_WritesTheReportOfThePickedFiles()
        ' An empty DSGNRD1.dgn in the Roadway folder is a second file for the batch to report.
        File.WriteAllText(Path.Combine(roadway, "DSGNRD1.dgn"), "")
        Dim report As String = Path.Combine(dir, "batch.txt")
        Dim driver As New ModalDriver()
        ' BeginInvoke queues PickAll on the picker's thread, so it runs once the picker's message
        ' loop is pumping.
        driver.On(Of frmFolderPicker)(Sub(f) f.BeginInvoke(New Action(Sub() PickAll(f, report))))
        Using driver
            Dim output As String = Ustation.Ustation.Run("uStnQCInspector QCBatch")
            Assert.DoesNotContain("Key-in failed", output)
            Assert.Single(driver.Forms)
        End Using
        Dim text As String = File.ReadAllText(report)
        Assert.Contains("PLANRD01.dgn,PLANRD,Critical=True,CorrectFolder=True", text)
        Assert.Contains("DSGNRD1.dgn,PLANRD,Critical=False,CorrectFolder=True", text)
    End Sub

    ''' <summary>Opens the results grid and makes the row of the element on the level the rule lacks (or the other) current.</summary>
    Private Shared Function GridAt(ByVal bogusRow As Boolean) As frmDataGridView
        Ustation.Ustation.Run("uStnQCInspector QCQuick")
        Dim grid As frmDataGridView = OpenForm(Of frmDataGridView)()
        Dim view As DataGridView = ModalDriver.Field(Of DataGridView)(grid, "_DataGridView1")
        ' The level column is non-empty only on the Bogus row, so True picks that row and False
        ' the symbology row.
        Dim row As DataGridViewRow = view.Rows.Cast(Of DataGridViewRow)().Single(Function(r) (CStr(r.Cells(2).Value) <> "") = bogusRow)
        ' Clearing the selection first leaves only the chosen row selected, as a user's single
        ' pick would, and the menu handlers then act on that row.
        view.ClearSelection()
        view.CurrentCell = row.Cells(0)
        row.Selected = True
        Return grid
    End Function

    <Fact>
    Public Sub SelectingARow_ShowsTheElementsSymbology()
        Using grid As frmDataGridView = GridAt(False)
            Assert.Equal("Level       : RoadCL", ModalDriver.Field(Of Label)(grid, "_lblLevel").Text)
            Assert.Equal("Color       : 0", ModalDriver.Field(Of Label)(grid, "_lblColor").Text)
        End Using
    End Sub

    <Fact>
    Public Sub FixLevel_MovesTheElementToThePickedLevel()
        Using grid As frmDataGridView = GridAt(True), driver As New ModalDriver()
            driver.On(Of dlgLayers)(Sub(d) d.BeginInvoke(New Action(Sub()
                                                                       Dim levels As ComboBox = ModalDriver.Field(Of ComboBox)(d, "_cmbxLayerSelector")
                                                                       ' The first level entry starting with RoadEOP is
                                                                       ' chosen, whatever text follows the name in the
                                                                       ' list.
                                                                       levels.SelectedItem = levels.Items.Cast(Of String)().First(Function(i) i.StartsWith("RoadEOP"))
                                                                       ModalDriver.Field(Of Button)(d, "_OK_Button").PerformClick()
                                                                   End Sub)))
            ModalDriver.Call(grid, "menuItemFixLayer_Click", grid, EventArgs.Empty)
            Assert.Single(driver.Forms)
            Assert.Equal(1, ModalDriver.Field(Of DataGridView)(grid, "_DataGridView1").Rows.Count)
            ' After the move, 2 of 3 elements pass: 2/3 is shown as 66%.
            Assert.StartsWith("QC Compliance: 66%", ModalDriver.Field(Of Label)(grid, "_lblStatus").Text)
        End Using
        ' Element 2 is the line placed on Bogus, now on RoadEOP.
        Assert.Equal("RoadEOP", HostRuntime.ActiveModel.Elements(2).Level)
    End Sub

    <Fact>
    Public Sub FixSymbology_SetsTheFlaggedSymbologyByLevel_AndTheFileThenPassesMore()
        Using grid As frmDataGridView = GridAt(False)
            ModalDriver.Call(grid, "menuItemFixSymbology_Click", grid, EventArgs.Empty)
            Assert.Equal(1, ModalDriver.Field(Of DataGridView)(grid, "_DataGridView1").Rows.Count)
        End Using
        Dim fixedLine As ElementData = HostRuntime.ActiveModel.Elements(1)
        ' The flagged line gets the same ByLevel values the constructor gave element 0.
        Assert.Equal("-1", fixedLine.Values("color"))
        Assert.Equal("ByLevel", fixedLine.Values("style"))
        ' The Bogus line still fails, so 2 of 3 pass: 66%.
        Assert.Contains(Popups("uStnQCInspector QCCheck"), Function(m) m.Contains("Compliance: 66%"))
    End Sub

    <Fact>
    Public Sub CreateException_StoresTheExceptionAndTheNextQCLetsTheElementPass()
        ' The exception file is written under eng_data in the design's folder, and that folder is
        ' created here.
        Directory.CreateDirectory(Path.Combine(roadway, "eng_data"))
        Using grid As frmDataGridView = GridAt(True), driver As New ModalDriver()
            driver.On(Of frmException)(Sub(f) f.BeginInvoke(New Action(Sub()
                                                                          ModalDriver.Field(Of TextBox)(f, "_txtExceptionName").Text = "Survey"
                                                                          ModalDriver.Field(Of TextBox)(f, "_txtExceptionDescription").Text = "Survey level"
                                                                          ModalDriver.Field(Of Button)(f, "_OK_Button").PerformClick()
                                                                      End Sub)))
            ModalDriver.Call(grid, "menuItemCreateException_Click", grid, EventArgs.Empty)
            Assert.Single(driver.Forms)
        End Using
        ' One line: the name, the description, level Bogus, then three zeros.
        Assert.Equal({"Survey,Survey level,Bogus,0,0,0"}, File.ReadAllLines(Path.Combine(roadway, "eng_data", "PLANRD_exception.csv")))
        ' The exception lets the Bogus line pass, while the symbology line still fails: 2 of 3,
        ' 66%.
        Assert.Contains(Popups("uStnQCInspector QCCheck"), Function(m) m.Contains("Compliance: 66%"))
    End Sub

    <Fact>
    Public Sub HiliteColour_SendsSetHiliteWithThePickedColour()
        Using grid As frmDataGridView = GridAt(True), driver As New ModalDriver()
            ' The chooser's button named Red is clicked, and the grid's button must take that
            ' colour.
            driver.On(Of frmColorChooser)(Sub(f) f.BeginInvoke(New Action(Sub() f.Controls.OfType(Of Button)().Single(Function(b) b.Name = "Red").PerformClick())))
            Dim button As Button = ModalDriver.Field(Of Button)(grid, "_btnColor")
            ' The designer keeps the button hidden; its handler is called.
            ModalDriver.Call(grid, "btnColor_Click", button, EventArgs.Empty)
            Assert.Single(driver.Forms)
            Assert.Equal(System.Drawing.Color.Red, button.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub QCBatch_Cancelled_WritesNoReport()
        Dim driver As New ModalDriver()
        driver.On(Of frmFolderPicker)(Sub(f) f.BeginInvoke(New Action(Sub() ModalDriver.Field(Of Button)(f, "_Cancel_Button").PerformClick())))
        Using driver
            Ustation.Ustation.Run("uStnQCInspector QCBatch")
            Assert.Single(driver.Forms)
        End Using
        Assert.Empty(Directory.GetFiles(roadway, "*.txt"))
    End Sub

    <Fact>
    Public Sub DoubleClickingARowHeader_HighlightsTheElement_AndCancelClosesTheGrid()
        Using grid As frmDataGridView = GridAt(True)
            Dim view As DataGridView = ModalDriver.Field(Of DataGridView)(grid, "_DataGridView1")
            Dim row As Integer = view.CurrentCell.RowIndex
            ' Column index -1 is the row header, and a click count of 2 makes it a double-click on
            ' the current row.
            ModalDriver.Call(grid, "DataGridView1_CellMouseDoubleClick", view, New DataGridViewCellMouseEventArgs(-1, row, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
            ' The element is read as Object and its members are late-bound.
            Dim element As Object = ModalDriver.Field(Of Object)(grid, "currentSelectedElement")
            ' ID 3 is the third element placed, the Bogus line.
            Assert.Equal(3L, CLng(element.ID))
            Assert.True(CBool(element.IsHighlighted))
            ' Cancel clears the highlight and disposes the grid.
            ModalDriver.Field(Of Button)(grid, "_btnCancel").PerformClick()
            Assert.False(CBool(element.IsHighlighted))
            Assert.True(grid.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub FolderPicker_UpdateListWithSubfolders_AndAddTakesTheSelectedFile()
        Dim subfolder As String = Path.Combine(roadway, "sub")
        Directory.CreateDirectory(subfolder)
        File.WriteAllText(Path.Combine(subfolder, "DSGNRD2.dgn"), "")
        ' A second file, PLANRD01.i.dgn, is placed in the folder, but only DSGNRD2.dgn is added to
        ' the batch.
        File.WriteAllText(Path.Combine(roadway, "PLANRD01.i.dgn"), "")
        Dim report As String = Path.Combine(dir, "batch.txt")
        Dim driver As New ModalDriver()
        driver.On(Of frmFolderPicker)(Sub(f) f.BeginInvoke(New Action(Sub()
                                                                         ' Sub-folders are switched on before the list is
                                                                         ' updated, so sub\DSGNRD2.dgn is among the possible
                                                                         ' files.
                                                                         ModalDriver.Field(Of CheckBox)(f, "_cbSubFolders").Checked = True
                                                                         ModalDriver.Field(Of Button)(f, "_btnUpdateList").PerformClick()
                                                                         Dim possible As ListBox = ModalDriver.Field(Of ListBox)(f, "_lbPossibleFiles")
                                                                         ' FindIndex gives -1 when no entry ends with
                                                                         ' DSGNRD2.dgn.
                                                                         possible.SelectedIndex = possible.Items.Cast(Of String)().ToList().FindIndex(Function(i) i.EndsWith("DSGNRD2.dgn"))
                                                                         ModalDriver.Field(Of Button)(f, "_btnAddFiles").PerformClick()
                                                                         ModalDriver.Field(Of TextBox)(f, "_txtReportName").Text = report
                                                                         ModalDriver.Field(Of Button)(f, "_OK_Button").PerformClick()
                                                                     End Sub)))
        Using driver
            Ustation.Ustation.Run("uStnQCInspector QCBatch")
        End Using
        Dim lines() As String = File.ReadAllLines(report)
        ' Only the one added file is reported, so the report has exactly two lines, the second
        ' being that file's.
        Assert.Equal(2, lines.Length)
        Assert.EndsWith("DSGNRD2.dgn,PLANRD,Critical=False,CorrectFolder=True", lines(1))
    End Sub

End Class

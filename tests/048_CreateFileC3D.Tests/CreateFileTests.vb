Imports System.IO
Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports CreateFile_C3D
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The CreateFile command typed into acad.exe's dispatch, on a control workbook and template made for each test, and the
''' control workbook reader and county table it rests on.
''' </summary>
Public Class CreateFileTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temp folder, named with a fresh GUID in "N" form (32 hex
    ''' digits, no dashes). The workbook, template and project of one test therefore never meet
    ''' another's, and Dispose removes the whole tree.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "createfile048-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly workbook As String
    Private ReadOnly project As String

    ''' <summary>
    ''' xUnit builds a new instance for every Fact, so the control workbook and seed template are
    ''' written again before each test and start from the same rows.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        workbook = Path.Combine(dir, "control.xlsx")
        project = Path.Combine(dir, "P1")
        ' Columns: 1 default folder, 3 base name, 4 model, 5 description, 6 rule, 7 seed, 8 left out when set,
        ' 9 template, 10 discipline, 11 file group, 12 key-ins.
        WriteWorkbook(workbook, "rule_filename",
            {"", "Folder", "", "Base", "Model", "Description", "Rule", "Seed", "Skip", "Template", "Discipline", "Group", "Keyin"},
            {"1", "roadway", "", "PLANRD*", "Design", "Roadway plan", "PLANRD", "s.dgn", "", "Seed.dwt", "Roadway", "Plans", ""},
            {"2", "roadway", "", "PROFRD", "Design", "Roadway profile", "PROFRD", "s.dgn", "", "Seed.dwt", "roadway", "plans", ""},
            {"3", "drainage", "", "DRAIN", "Design", "Old drainage", "DRAIN", "s.dgn", "x", "Seed.dwt", "Drainage", "Plans", ""},
            {"4", "drainage", "", "DRNOTMP", "Design", "No template", "DRAIN", "s.dgn", "", "", "Drainage", "Plans", ""},
            {"5", "drainage", "", "DRPLAN", "Design", "Drainage plan", "DRAIN", "s.dgn", "", "Seed.dwt", "Drainage", "Structures", ""})
        ' A default drawing built without a document and saved as Seed.dwt. That is the name rows
        ' 1, 2, 3 and 5 give in the template column, so the command has a real file to copy; row 4
        ' names no template.
        Using db As New Database(True, True)
            db.SaveAs(Path.Combine(dir, "Seed.dwt"), DwgVersion.Current)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The open forms are copied with ToList before closing. Closing a form takes it out of
        ' OpenForms, which would change the collection while the loop walks it.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
        ' The recursive delete also removes the project folder the command created under the temp
        ' folder.
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>A workbook with one sheet of text cells (shared strings), every cell stored, empty ones too.</summary>
    Private Shared Sub WriteWorkbook(path As String, sheetName As String, ParamArray rows As String()())
        ' The workbook stores no cell references, so a reader can place each cell only by its
        ' position in the row. Every value, empty ones included, is a shared-string cell.
        Using document As SpreadsheetDocument = SpreadsheetDocument.Create(path, SpreadsheetDocumentType.Workbook)
            Dim workbookPart As WorkbookPart = document.AddWorkbookPart()
            workbookPart.Workbook = New Workbook()
            Dim strings As New List(Of String)
            Dim data As New SheetData()
            For Each values As String() In rows
                Dim row As New Row()
                For Each value As String In values
                    ' Each distinct text is kept once, and IndexOf returns its first position. For
                    ' example, "roadway" in rows 1 and 2 points both cells at the same index, and
                    ' "" gets an index like any other text.
                    If Not strings.Contains(value) Then strings.Add(value)
                    row.Append(New Cell With {.DataType = CellValues.SharedString, .CellValue = New CellValue(strings.IndexOf(value).ToString())})
                Next
                data.Append(row)
            Next
            Dim sharedStrings As SharedStringTablePart = workbookPart.AddNewPart(Of SharedStringTablePart)()
            ' Preserve keeps leading and trailing spaces in the stored XML, so a cell's text reads
            ' back exactly as written.
            sharedStrings.SharedStringTable = New SharedStringTable(strings.Select(Function(s) New SharedStringItem(New Text(s) With {.Space = SpaceProcessingModeValues.Preserve})))
            Dim worksheetPart As WorksheetPart = workbookPart.AddNewPart(Of WorksheetPart)()
            worksheetPart.Worksheet = New Worksheet(data)
            ' The sheet name is passed in. A workbook whose only sheet is "Sheet1" with one data
            ' row leaves ControlFileObj as Nothing, as the last ControlFile test shows.
            workbookPart.Workbook.AppendChild(New Sheets(New Sheet With {.Id = workbookPart.GetIdOfPart(worksheetPart), .SheetId = 1, .Name = sheetName}))
        End Using
    End Sub

    ''' <summary>
    ''' The string indexer of Controls searches only the form's direct children by Name. A missing
    ''' name gives Nothing, and a control of another type fails in CType.
    ''' </summary>
    Private Shared Function C(Of T As System.Windows.Forms.Control)(form As Form, name As String) As T
        Return CType(form.Controls(name), T)
    End Function

    ''' <summary>Types CreateFile; in its window loads the workbook, picks the project, county and group, pushes Create.</summary>
    Private Function CreateFile(group As String, Optional answer As Func(Of String, DialogResult) = Nothing) As ModalDriver
        ' The session's line reader always returns Nothing, because every command is given through
        ' Execute rather than read from input.
        Dim output As New StringWriter()
        Dim session As New AcadSession(Function() Nothing, output)
        session.Execute("NETLOAD " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CreateFile_C3D.dll"))
        ' NEW gives the session an active drawing before CreateFile runs.
        session.Execute("NEW " & Path.Combine(dir, "active.dwg"))
        Dim driver As New ModalDriver()
        ' Only tests that pass an answer register a message-box handler; the function receives the
        ' box's text and returns the button to press.
        If answer IsNot Nothing Then driver.OnMessageBox(answer)
        ' BeginInvoke delays the steps until the shown window is pumping messages, so the controls
        ' are filled on a live modal window. The group is chosen only after Load has read the
        ' workbook whose path was typed first.
        driver.On(Of MainWindow)(
            Sub(f) f.BeginInvoke(New Action(
                Sub()
                    C(Of TextBox)(f, "textBoxControlFile").Text = workbook
                    C(Of Button)(f, "buttonLoad").PerformClick()
                    C(Of ComboBox)(f, "comboBoxFileGroup").SelectedItem = group
                    C(Of ComboBox)(f, "comboBoxCounty").SelectedItem = "Polk"
                    C(Of TextBox)(f, "textBoxProject").Text = project
                    C(Of Button)(f, "buttonCreate").PerformClick()
                    ' Closing the window ends its modal loop, which lets session.Execute return.
                    f.Close()
                End Sub)))
        Using driver
            session.Execute("CreateFile")
            Assert.Null(session.LastError)
        End Using
        ' The driver is returned after it is disposed so callers can still read the message texts
        ' it recorded.
        Return driver
    End Function

    <Fact>
    Public Sub CreateFile_CopiesTheTemplateToTheProjectAndOpensItInTheCountysCoordinateSystem()
        CreateFile("Plans")

        ' The workbook gives the base name as PLANRD* under default folder roadway. The file is
        ' expected at project\roadway\PLANRD.dwg, without the asterisk.
        Dim output As String = Path.Combine(project, "roadway", "PLANRD.dwg")
        Assert.True(File.Exists(output))
        Assert.Equal(output, Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name)
        ' FL83-WF is Polk's zone, which the FloridaCounties test also checks, so the opened
        ' drawing takes the chosen county's coordinate system.
        Assert.Equal("FL83-WF", Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode)
    End Sub

    <Fact>
    Public Sub CreateFile_KeepsAnExistingFileWhenTheUserSaysNo()
        Dim output As String = Path.Combine(project, "roadway", "PLANRD.dwg")
        Directory.CreateDirectory(Path.GetDirectoryName(output))
        File.WriteAllText(output, "old")

        ' Every message box is answered No.
        Dim driver As ModalDriver = CreateFile("Plans", Function(t) DialogResult.No)

        Assert.Contains(driver.Messages, Function(m) m.Contains("already exists"))
        Assert.Equal("old", File.ReadAllText(output))
    End Sub

    <Fact>
    Public Sub CreateFile_ReadsTheWorkbookByColumn_WhenBlankCellsAreLeftOutAsExcelSavesThem()
        ' As Excel saves a workbook: each cell names its column, and blank cells are not stored.
        Using document As SpreadsheetDocument = SpreadsheetDocument.Open(workbook, True)
            Dim strings As List(Of SharedStringItem) = document.WorkbookPart.SharedStringTablePart.SharedStringTable.Elements(Of SharedStringItem)().ToList()
            Dim rowNumber As Integer = 0
            For Each row As Row In document.WorkbookPart.WorksheetParts.First().Worksheet.Descendants(Of Row)()
                rowNumber += 1
                Dim cells As List(Of Cell) = row.Elements(Of Cell)().ToList()
                For i As Integer = 0 To cells.Count - 1
                    ' The reference is built from the cell's position: column letter A plus i,
                    ' then the row count. Because it is written before the empty cells are
                    ' dropped, the remaining cells keep their true columns. In row 2 the empty
                    ' third cell goes, so PLANRD* stays at D2 but becomes the third stored cell. A
                    ' reader that counted positions would take it as column 3.
                    cells(i).CellReference = ChrW(AscW("A"c) + i) & rowNumber
                    If strings(Integer.Parse(cells(i).CellValue.Text)).InnerText = "" Then cells(i).Remove()
                Next
            Next
        End Using

        CreateFile("Plans")

        Assert.True(File.Exists(Path.Combine(project, "roadway", "PLANRD.dwg")))
    End Sub

    <Fact>
    Public Sub ControlFile_GroupsTheKeptRowsByDisciplineAndFileGroupIgnoringCase()
        Dim control As New ControlFile(workbook)

        ' Discipline keys keep the first spelling met, so "Roadway" in row 1 also takes row 2's
        ' "roadway". Keys appear in the order of first appearance.
        Assert.Equal({"Roadway", "Drainage"}, control.ControlFileObj.Select(Function(d) d.Key))
        Dim roadway As ControlFileGroup = control.ControlFileObj(0).Value
        Assert.Equal({"Plans"}, roadway.ControlFileGroupList.Select(Function(g) g.Key))
        Dim plans As List(Of ControlFileRecord) = roadway.ControlFileGroupList(0).Value.Records
        ' Both base names come out without the asterisk that row 1's PLANRD* carries in the
        ' workbook.
        Assert.Equal({"PLANRD", "PROFRD"}, plans.Select(Function(r) r.BaseFilename))
        Assert.Equal("Seed.dwt", plans(0).Template)
        Assert.Equal("roadway", plans(0).DefaultFolder)
        ' A row with column 8 set or without a template is left out.
        Dim drainage As ControlFileGroup = control.ControlFileObj(1).Value
        ' Only row 5 is left for Drainage: row 3 has "x" in column 8 and row 4 has no template.
        ' Its group is Structures.
        Assert.Equal({"Structures"}, drainage.ControlFileGroupList.Select(Function(g) g.Key))
    End Sub

    <Fact>
    Public Sub ControlFile_WithoutItsSheetOrFile_HoldsNothing()
        Dim other As String = Path.Combine(dir, "other.xlsx")
        WriteWorkbook(other, "Sheet1", {"h"}, {"1"})

        ' A workbook without the expected sheet and a path to no file both leave ControlFileObj as
        ' Nothing rather than throwing.
        Assert.Null(New ControlFile(other).ControlFileObj)
        Assert.Null(New ControlFile(Path.Combine(dir, "missing.xlsx")).ControlFileObj)
    End Sub

    <Fact>
    Public Sub FloridaCounties_FindsCountiesByNameAndNumber()
        Dim counties As New FloridaCounties()

        Dim polk As County = counties.GetCountyObjectByName("Polk")
        Assert.Equal({"1", "FL83-WF", "16"}, {polk.District, polk.CoordinateSystem, polk.CountyNumber.ToString()})
        Assert.Equal("FL83-NF", counties.GetCountyObjectByName("Leon").CoordinateSystem)
        Assert.Equal("Polk", counties.GetCountyNameByNumber("16"))
        ' A county number that is not a number gives an empty name rather than an error.
        Assert.Equal("", counties.GetCountyNameByNumber("sixteen"))
        ' An unknown county name gives Nothing.
        Assert.Null(counties.GetCountyObjectByName("Nowhere"))
        ' Every county has its own district, zone and number (none takes the previous county's).
        Dim clay As County = counties.GetCountyObjectByName("Clay")
        Assert.Equal({"2", "FL83-NF", "71"}, {clay.District, clay.CoordinateSystem, clay.CountyNumber.ToString()})
        Assert.Equal("6", counties.GetCountyObjectByName("Miami-Dade").District)
        Assert.Equal(94, counties.GetCountyObjectByName("St. Lucie").CountyNumber)
        ' The table holds 67 counties.
        Assert.Equal(67, counties.Counties.Count)
    End Sub
End Class

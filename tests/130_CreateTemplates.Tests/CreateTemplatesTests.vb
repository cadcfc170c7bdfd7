Imports System.IO
Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The template builder's commands typed into acad.exe's dispatch, on the standards data 070 ships and a seed template
''' made for each test. The code joins folders and names with backslashes, which under Mono are literal file names in
''' the folder above (e.g. "&lt;dir&gt;/dwt\PLANRD.dwt").
''' </summary>
Public Class CreateTemplatesTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own GUID-named folder. Dispose also clears temp files whose names begin
    ''' with this folder's name.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "templates130-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly output As New StringWriter()
    Private ReadOnly session As AcadSession
    Private ReadOnly seed As String

    ''' <summary>
    ''' Creates the dwt and dws output folders and a seed template that carries an extra layer,
    ''' Scrap. It then starts a session with a new active drawing and loads the plugin, so each test
    ''' can type its commands directly.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Path.Combine(dir, "dwt"))
        Directory.CreateDirectory(Path.Combine(dir, "dws"))
        seed = Path.Combine(dir, "seed.dwt")
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim lt = CType(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)
                ' The expected layer lists of the built templates leave Scrap out, which shows the
                ' seed's own layers are not carried over.
                lt.Add(New LayerTableRecord With {.Name = "Scrap"})
                tr.Commit()
            End Using
            db.SaveAs(seed, DwgVersion.Current)
        End Using
        session = New AcadSession(Function() Nothing, output)
        session.Execute("NEW " & Path.Combine(dir, "active.dwg"))
        session.Execute("NETLOAD " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CreateTemplates.dll"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList copies the open forms first, because closing a form removes it from the
        ' collection being walked.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
        Directory.Delete(dir, True)
        ' Paths joined as dir and a backslash name are single files in the temp folder itself, not
        ' inside dir, so the recursive delete above misses them.
        For Each f As String In Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(dir) & "*")
            File.Delete(f)
        Next
    End Sub

    ''' <summary>
    ''' Finds a control by name at any depth in the form. Single fails if the name is missing or
    ''' used twice.
    ''' </summary>
    Private Shared Function C(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Function Read(path As String) As Database
        ' The database is built empty (False) so ReadDwgFile can fill it from the file, and it is
        ' not tied to a document (True).
        Dim db As New Database(False, True)
        db.ReadDwgFile(path, FileOpenMode.OpenForReadAndReadShare, False, Nothing)
        Return db
    End Function

    ''' <summary>
    ''' Returns the layer names in layer-table order, so tests compare them as ordered arrays.
    ''' </summary>
    Private Shared Function LayerNames(db As Database) As String()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Return CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable).Cast(Of ObjectId)().
                Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), LayerTableRecord).Name).ToArray()
        End Using
    End Function

    ''' <summary>Types CreateTemplateFile and fills the dialog (070's standards data, the seed, the two folders), then OK.</summary>
    Private Sub CreateTemplates(create As Boolean)
        Dim standards As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "standardsdata")
        Dim driver As New ModalDriver()
        ' The handler is registered before the command runs. BeginInvoke delays filling the fields
        ' until the dialog's message loop is running.
        driver.On(Of Global.CreateTemplates.frmMain)(
            Sub(f) f.BeginInvoke(New Action(
                Sub()
                    C(Of TextBox)(f, "txtBoxRuleFileList").Text = Path.Combine(standards, "CADDStandards.xml")
                    C(Of TextBox)(f, "textBoxCaddLookup").Text = Path.Combine(standards, "CADDStandardsLookup.xml")
                    C(Of TextBox)(f, "txtBoxSeedTemplateFile").Text = seed
                    C(Of TextBox)(f, "txtBoxDestinationFolder").Text = Path.Combine(dir, "dwt")
                    C(Of TextBox)(f, "txtBoxDWSDestinationFolder").Text = Path.Combine(dir, "dws")
                    ' The create flag picks which of the two radio buttons, rbCreate or rbUpdate,
                    ' the run uses.
                    C(Of RadioButton)(f, If(create, "rbCreate", "rbUpdate")).Checked = True
                    C(Of Button)(f, "OK_Button").PerformClick()
                End Sub)))
        Using driver
            session.Execute("CreateTemplateFile")
            Assert.Null(session.LastError)
            ' Messages collects the message boxes shown during the run, and "Processing Complete"
            ' must be among them.
            Assert.Contains("Processing Complete", driver.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub CreateTemplateFile_BuildsOneTemplatePerRuleWithItsLayersFiltersStateAndProperties()
        CreateTemplates(True)

        ' The forward slash then backslash matches the file name exactly as the code writes it.
        Dim plan As Database = Read(dir & "/dwt\PLANRD.dwt")
        Assert.Equal({"0", "RoadCL", "RoadEOP"}, LayerNames(plan))
        Assert.Equal("planrd", plan.SummaryInfo.Subject)
        ' The title begins with the lower-case rule name and a year; the text inside the
        ' parentheses is not checked.
        Assert.StartsWith("planrd 2019 Template (", plan.SummaryInfo.Title)
        Assert.Equal({"0", "DrainPipe"}, LayerNames(Read(dir & "/dws\DRAINAGE.dws")))
        ' Intersect keeps only the three rule layers, so other layers in the combined template do
        ' not matter, but their order must still match.
        Assert.Equal({"RoadCL", "RoadEOP", "DrainPipe"}, LayerNames(Read(dir & "/dwt\CombinedLayers.dwt")).Intersect({"RoadCL", "RoadEOP", "DrainPipe"}).ToArray())
        ' The layer-state file written beside the template starts with a header naming the rule,
        ' followed by tab-separated lines per layer.
        Dim state As String() = File.ReadAllLines(dir & "/dwt\PLANRD.las")
        Assert.Equal("LayerState PLANRD", state(0))
        Assert.Contains(state, Function(l) l.StartsWith("RoadCL" & vbTab & "On=True"))
    End Sub

    <Fact>
    Public Sub CreateTemplateFile_Update_RebuildsOnlyTheRulesWhoseTemplateIsBesideTheSeed()
        Using db As New Database(True, True)
            ' The empty template is named with the same backslash join as the code, so the update
            ' run finds a PLANRD template beside the seed.
            db.SaveAs(dir & "\PLANRD.dwt", DwgVersion.Current)
        End Using

        CreateTemplates(False)

        Assert.Equal({"0", "RoadCL", "RoadEOP"}, LayerNames(Read(dir & "/dwt\PLANRD.dwt")))
        ' DRAINAGE has no template beside the seed, so update mode skips it.
        Assert.False(File.Exists(dir & "/dwt\DRAINAGE.dwt"))
        ' The combined template is still written in update mode.
        Assert.True(File.Exists(dir & "/dwt\CombinedLayers.dwt"))
    End Sub

    <Fact>
    Public Sub CreateTemplateFile_Cancelled_LeavesTheActiveDrawingAndWritesNothing()
        Using driver As New ModalDriver()
            ' The dialog is cancelled as soon as its message loop runs.
            driver.On(Of Global.CreateTemplates.frmMain)(Sub(f) f.BeginInvoke(New Action(Sub() C(Of Button)(f, "Cancel_Button").PerformClick())))
            session.Execute("CreateTemplateFile")
            ' Cancelling must show no message box.
            Assert.Empty(driver.Messages)
        End Using
        ' The active document must still be the one opened in the constructor.
        Assert.Equal(Path.Combine(dir, "active.dwg"), session.ActiveDocument.Name)
        ' Only the seed is left as a file directly in dir; the dwt and dws folders are not files,
        ' so they are not listed.
        Assert.Equal({"seed.dwt"}, Directory.GetFiles(dir).Select(Function(f) Path.GetFileName(f)).ToArray())
    End Sub

    <Fact>
    Public Sub ASD_DeletesTheAnnotationScalesNotInUse()
        Dim db As Database = session.ActiveDocument.Database
        Dim scales = db.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES")
        For Each name As String In {"1:1", "1:20", "1:40"}
            scales.AddContext(New AnnotationScale With {.Name = name})
        Next
        ' 1:40 is the current annotation scale and so counts as in use, while 1:1 and 1:20 have no
        ' users and must be deleted.
        db.SetHeaderValue("CANNOSCALE", "1:40")

        session.Execute("ASD")

        Assert.Equal({"1:40"}, scales.Select(Function(c) c.Name).ToArray())
    End Sub

    <Fact>
    Public Sub PurgeLinetypesAndPurgeBlocks_EraseOnlyWhatNothingUses()
        Dim db As Database = session.ActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ltt = CType(tr.GetObject(db.LinetypeTableId, OpenMode.ForWrite), LinetypeTable)
            ltt.Add(New LinetypeTableRecord With {.Name = "DASHED"})
            ltt.Add(New LinetypeTableRecord With {.Name = "HIDDEN"})
            Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
            Dim used As New BlockTableRecord With {.Name = "Used"}
            Dim usedId As ObjectId = bt.Add(used)
            bt.Add(New BlockTableRecord With {.Name = "Unused"})
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
            ' HIDDEN is used by a line and Used by a block reference, while DASHED and Unused have
            ' no users.
            ms.AppendEntity(New Line(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), New Autodesk.AutoCAD.Geometry.Point3d(1, 0, 0)) With {.Linetype = "HIDDEN"})
            ms.AppendEntity(New BlockReference(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), usedId))
            tr.Commit()
        End Using

        session.Execute("purgelinetypes")
        session.Execute("PurgeBlocks")

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ltt = CType(tr.GetObject(db.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
            Assert.False(ltt.Has("DASHED"))
            Assert.True(ltt.Has("HIDDEN"))
            ' Continuous must survive the linetype purge alongside HIDDEN.
            Assert.True(ltt.Has("Continuous"))
            Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Assert.False(bt.Has("Unused"))
            Assert.True(bt.Has("Used"))
        End Using
    End Sub
End Class

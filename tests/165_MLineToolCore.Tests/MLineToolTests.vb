Imports System.IO
Imports System.Reflection
Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports MLineToolCore
Imports PayItemDatabaseCore
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The MLT command through acad.exe's dispatch, then formMLine's own handlers. Prompts read the lines queued in
''' Answers. The drawing: layers EDGE, "STRIPE (10-30)"; polyline L (0,0)-(100,0)-(100,100); polyline S (0,0)-(100,0);
''' alignment CL from (0,50) to (200,50), starting at station 100.
''' </summary>
Public Class MLineToolTests
    Implements IDisposable

    ''' <summary>
    ''' A separate folder for each test under a GUID name; Dispose deletes it with everything
    ''' written there.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "mline-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Each command-line prompt takes the next line; once the queue is empty the prompt gets
    ''' Nothing, which the handlers treat as a cancelled pick.
    ''' </summary>
    Private ReadOnly Answers As New Queue(Of String)
    ''' <summary>
    ''' The session writes its command-line text here.
    ''' </summary>
    Private ReadOnly output As New StringWriter()
    ''' <summary>
    ''' Created in Start, after the drawing exists.
    ''' </summary>
    Private session As AcadSession
    ''' <summary>Answers the forms, file dialogs and message boxes the handlers open (Messages keeps the texts).</summary>
    Private ReadOnly driver As New ModalDriver()
    ''' <summary>The dialogs the code opened, disposed with the test.</summary>
    Private ReadOnly opened As New FormList()

    ''' <summary>
    ''' Add returns the form it stored, so a driver callback can register a dialog and call
    ''' BeginInvoke on it in one expression; Shadows hides List's Add, which returns nothing.
    ''' </summary>
    Private Class FormList
        Inherits List(Of Form)
        Public Shadows Function Add(f As Form) As Form
            MyBase.Add(f)
            Return f
        End Function
    End Class
    ''' <summary>
    ''' Hex handle strings set in Drawing: they answer the entity-selection prompts and let Drawn
    ''' tell the seeded polylines from newly drawn ones.
    ''' </summary>
    Private lHandle, sHandle, clHandle As String

    ''' <summary>
    ''' Layer EDGE exists in the drawing, but STRIPE does not (the drawing only has "STRIPE
    ''' (10-30)"), so the second item drives the missing-layer path.
    ''' </summary>
    Private Const PayItems As String =
"<?xml version=""1.0""?>
<PayitemDatabase>
  <Category Title=""Markings"">
    <PayItem><Attributes><Id>0710 11101</Id><Description>EDGE LINE SOLID 6""</Description><Layer>EDGE</Layer><ComputeMethodType>0</ComputeMethodType></Attributes></PayItem>
    <PayItem><Attributes><Id>0710 11201</Id><Description>SKIP STRIPE 6""</Description><Layer>STRIPE</Layer><ComputeMethodType>0</ComputeMethodType></Attributes></PayItem>
  </Category>
</PayitemDatabase>"

    Public Sub New()
        ' xUnit builds a new instance for every test, so each test gets its own folder.
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The driver is disposed first, then every dialog it recorded, then any MLT window still
        ' open.
        driver.Dispose()
        For Each f In opened
            f.Dispose()
        Next
        ' ToList takes a copy, because closing a form removes it from OpenForms during the loop.
        For Each f In Application.OpenForms.OfType(Of formMLine)().ToList()
            f.Close()
            f.Dispose()
        Next
        ' These shared values would otherwise carry into the next test, where MLT would find a
        ' window already running.
        formMLine.MLine = Nothing
        MLineTool.Commands.IsWindowRunning = False
        Try
            ' Removes the database setting the tests write; the False argument makes a missing key
            ' no error, and the Try ignores any other failure.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\VB and VBA Program Settings\ZalroRa\Database", False)
        Catch
        End Try
        Try
            Directory.Delete(dir, True)
        Catch
        End Try
    End Sub

    Private Function Drawing() As String
        Dim file As String = Path.Combine(dir, "mline.dwg")
        ' A new database with its default objects and no document; it is saved to a file so OPEN
        ' can load it like a real drawing.
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim lt = CType(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)
                lt.Add(New LayerTableRecord With {.Name = "EDGE"})
                lt.Add(New LayerTableRecord With {.Name = "STRIPE (10-30)"})
                Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
                Dim l As New Polyline()
                l.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
                l.AddVertexAt(1, New Point2d(100, 0), 0, 0, 0)
                l.AddVertexAt(2, New Point2d(100, 100), 0, 0, 0)
                ms.AppendEntity(l)
                Dim s As New Polyline()
                s.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
                s.AddVertexAt(1, New Point2d(100, 0), 0, 0, 0)
                ms.AppendEntity(s)
                ' CL runs along y = 50 and starts at station 100, so a point at x lies at station
                ' 100 + x: x = 50 gives "01+50.00".
                Dim cl As New Autodesk.Civil.DatabaseServices.Alignment With {.Name = "CL", .StartPoint = New Point2d(0, 50), .EndPoint = New Point2d(200, 50), .StartingStation = 100}
                ms.AppendEntity(cl)
                lHandle = l.Handle.ToString() : sHandle = s.Handle.ToString() : clHandle = cl.Handle.ToString()
                tr.Commit()
            End Using
            db.SaveAs(file, DwgVersion.Current)
        End Using
        Return file
    End Function

    ''' <summary>NETLOAD, OPEN and MLT through acad's dispatch; the window MLT opened.</summary>
    Private Function Start() As formMLine
        Dim file = Drawing()
        ' The prompt callback hands out queued answers in order, or Nothing when none are left.
        session = New AcadSession(Function() If(Answers.Count > 0, Answers.Dequeue(), Nothing), output)
        ' The add-in is loaded from the folder the tests run from.
        session.Execute("NETLOAD " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MLineToolCore.dll"))
        session.Execute("OPEN " & file)
        session.Execute("MLT")
        ' No error means NETLOAD, OPEN and MLT all completed.
        Assert.Null(session.LastError)
        Return Application.OpenForms.OfType(Of formMLine)().Single()
    End Function

    Private Shared Function Ctl(Of T)(target As Object, name As String) As T
        ' Public and non-public instance properties, so the form's controls can be reached by
        ' name.
        Const Any As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Return CType(target.GetType().GetProperty(name, Any).GetValue(target), T)
    End Function

    Private Shared Sub Click(form As Object, handler As String)
        ' Invokes the handler by name with a Nothing sender and empty event arguments.
        ModalDriver.Call(form, handler, Nothing, EventArgs.Empty)
    End Sub

    Private Function PayItem(id As String) As Payitem
        Dim file As String = Path.Combine(dir, "payitems.xml")
        ' The catalog is written once per test folder, then read again on every call.
        If Not IO.File.Exists(file) Then IO.File.WriteAllText(file, PayItems)
        ' Single throws unless exactly one item in the first category has that id.
        Return PayitemCategory.Read(file).Categories(0).PayItems.Single(Function(p) p.Attributes.Id = id)
    End Function

    ''' <summary>The polylines of model space other than L and S.</summary>
    Private Function Drawn() As List(Of Polyline)
        ' The alignment is not a Polyline, so OfType drops it along with every other entity type.
        Dim db = session.ActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
            Return ms.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of Polyline)() _
                .Where(Function(p) p.Handle.ToString() <> lHandle AndAlso p.Handle.ToString() <> sHandle).ToList()
        End Using
    End Function

    Private Shared Function Vertices(p As Polyline) As String
        ' Each vertex becomes "x,y" with at most two decimals, joined by spaces, e.g. "0,-5
        ' 105,-5".
        Return String.Join(" ", Enumerable.Range(0, p.NumberOfVertices).Select(Function(i) $"{p.GetPoint2dAt(i).X:0.##},{p.GetPoint2dAt(i).Y:0.##}"))
    End Function

    Private Function IsErased(handle As String) As Boolean
        Dim id As ObjectId
        ' The hex handle is parsed to Int64; when TryGetObjectId finds no object the entity counts
        ' as erased.
        Return Not session.ActiveDocument.Database.TryGetObjectId(New Handle(Convert.ToInt64(handle, 16)), id)
    End Function

    <Fact>
    Public Sub MLT_OpensOneWindowListingTheDrawingsAlignments()
        Dim form = Start()
        ' A second MLT while the window is open must not open another one.
        session.Execute("MLT")
        Assert.Single(Application.OpenForms.OfType(Of formMLine)())
        ' The list starts with "None", then the drawing's alignments by name.
        Assert.Equal({"None", "CL"}, CType(Ctl(Of ComboBox)(form, "comboBoxAssociateAlignment").DataSource, List(Of String)))
        form.Close()
        ' Closing the window clears the running flag, so MLT can open it again.
        Assert.False(MLineTool.Commands.IsWindowRunning)
    End Sub

    <Fact>
    Public Sub SelectEntity_APolylineGivesItsEndsAsTheRange()
        Dim form = Start()
        Answers.Enqueue(lHandle)
        Click(form, "buttonSelectEntity_Click")
        Assert.StartsWith("Object Id: (", Ctl(Of Label)(form, "labelSelectedEntity").Text)
        ' The range is L's first and last vertices, (0,0) and (100,100).
        Assert.Equal("(0, 0, 0)", Ctl(Of TextBox)(form, "TextBoxBeginPoint").Text)
        Assert.Equal("(100, 100, 0)", Ctl(Of TextBox)(form, "TextBoxEndPoint").Text)
        Assert.True(Ctl(Of CheckBox)(form, "CheckBoxEraseEntity").Enabled)
    End Sub

    <Fact>
    Public Sub SelectEntity_AnAlignmentThenPickedStationsGiveTheRange()
        Dim form = Start()
        Answers.Enqueue(clHandle)
        Click(form, "buttonSelectEntity_Click")
        Assert.Equal("Alignment: CL", Ctl(Of Label)(form, "labelSelectedEntity").Text)
        ' (50,60) lies at x = 50 on CL: station 150, "01+50.00"; (170.25,40) gives 270.25,
        ' "02+70.25".
        Answers.Enqueue("50,60")
        ModalDriver.Call(form, "ButtonSelectStationRange_Click", Ctl(Of Button)(form, "ButtonSelectBeginPoint"), EventArgs.Empty)
        Answers.Enqueue("170.25,40")
        ModalDriver.Call(form, "ButtonSelectStationRange_Click", Ctl(Of Button)(form, "ButtonSelectEndPoint"), EventArgs.Empty)
        Assert.Equal("01+50.00", Ctl(Of TextBox)(form, "TextBoxBeginPoint").Text)
        Assert.Equal("02+70.25", Ctl(Of TextBox)(form, "TextBoxEndPoint").Text)
        ' The Tag holds the point on the alignment, (50,50), not the picked (50,60).
        Assert.Equal(New Point3d(50, 50, 0), CType(Ctl(Of TextBox)(form, "TextBoxBeginPoint").Tag, Point3d))
    End Sub

    <Fact>
    Public Sub SelectEntity_CancelledPickLeavesNothingSelected()
        Dim form = Start()
        ' No answer is queued, so the pick gets Nothing.
        Click(form, "buttonSelectEntity_Click")
        Assert.Equal("", Ctl(Of Label)(form, "labelSelectedEntity").Text)
        Assert.Null(formMLine.AppVars.CurveEntity)
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub AddSubLine_TakesNameFeetAndInchesOffsetLayerAndPickedPayItem()
        Dim form = Start()
        Dim file As String = Path.Combine(dir, "payitems.xml")
        IO.File.WriteAllText(file, PayItems)
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ZalroRa\Database")
            ' The "Custom" value names the pay-item database file the pick window opens.
            key.SetValue("Custom", file)
        End Using
        ' A first run has no saved size and opens the pay-item window 0 by 0, which hangs Mono's X11 driver:
        ' save one as an earlier run would have.
        Call New classAppSettings With {.PayItemDialogWidth = 500, .PayItemDialogHeight = 400}.SaveSettings()
        Dim layers As String() = Nothing
        driver.On(Of formPayItemDatabase)(
            Sub(p)
                opened.Add(p)
                Dim tree = Ctl(Of TreeView)(p, "TreeViewPayItems")
                ' The first item under "Markings": EDGE LINE SOLID, on layer EDGE.
                tree.SelectedNode = tree.Nodes(0).Nodes(0)
                Click(p, "ButtonOK_Click")
            End Sub)
        driver.On(Of formSubLine)(
            Sub(f) opened.Add(f).BeginInvoke(New Action(
                Sub()
                    ' Run after the driver's tick, so it can answer the pay-item window this opens.
                    layers = Ctl(Of ComboBox)(f, "comboBoxLayers").Items.Cast(Of classLayer)().Select(Function(l) l.Name).ToArray()
                    Click(f, "buttonPayItem_Click")
                    Ctl(Of TextBox)(f, "textboxName").Text = "Edge"
                    ' 2 feet 6 inches; the LostFocus handler turns it into 2.5 before Add reads
                    ' it.
                    Ctl(Of TextBox)(f, "textboxOffset").Text = "2'6"""
                    Click(f, "textboxOffset_LostFocus")
                    Click(f, "buttonAdd_Click")
                End Sub)))
        Click(form, "buttonAdd_Click")
        Assert.Empty(driver.Messages)
        ' The layer list shows every layer in the drawing, "0" included.
        Assert.Equal({"0", "EDGE", "STRIPE (10-30)"}, layers)
        Dim subLine = Assert.Single(formMLine.MLine.SubLines)
        Assert.Equal(("Edge", 2.5, "EDGE", "0710 11101"), (subLine.Name, subLine.Offset, subLine.Layer, subLine.PayItemId))
        Assert.Equal(1, Ctl(Of DataGridView)(form, "DataGridView1").Rows.Count)
    End Sub

    <Fact>
    Public Sub PickPayItem_WithNoDatabase_SaysSo()
        Dim form = Start()
        ' No database key is set here, because Dispose removed the one earlier tests wrote.
        Call New classAppSettings With {.PayItemDialogWidth = 500, .PayItemDialogHeight = 400}.SaveSettings()
        Dim failed As Exception = Nothing
        ' No database named and the file dialog cancelled; the empty pick window is closed once its Load is done.
        driver.On(Of formPayItemDatabase)(Sub(p)
                                              opened.Add(p)
                                              ' Closing from Shown via BeginInvoke waits until the
                                              ' window has finished loading.
                                              AddHandler p.Shown, Sub() p.BeginInvoke(New Action(AddressOf p.Close))
                                          End Sub)
        driver.On(Of formSubLine)(
            Sub(f) opened.Add(f).BeginInvoke(New Action(
                Sub()
                    ' What the click throws is kept: left to the loop it would wait on Mono's unhandled-exception window.
                    Try
                        Click(f, "buttonPayItem_Click")
                    Catch ex As Exception
                        failed = ex
                    End Try
                    f.Close()
                End Sub)))
        Click(form, "buttonAdd_Click")
        Assert.Null(failed)
        ' The only message box is the missing-database error.
        Assert.Equal({"Error: No payitem database found."}, driver.Messages)
    End Sub

    <Fact>
    Public Sub AddSubLine_ABadOffsetOrACategoryKeepsTheWindowOpen_AMissingPayItemLayerLeavesTheListFree()
        Dim form = Start()
        Dim file As String = Path.Combine(dir, "payitems.xml")
        IO.File.WriteAllText(file, PayItems)
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ZalroRa\Database")
            key.SetValue("Custom", file)
        End Using
        Call New classAppSettings With {.PayItemDialogWidth = 500, .PayItemDialogHeight = 400}.SaveSettings()
        Dim failed As Exception = Nothing
        Dim pickOpen, subLineOpen, layersFree As Boolean
        driver.On(Of formPayItemDatabase)(
            Sub(p) opened.Add(p).BeginInvoke(New Action(
                Sub()
                    ' OK on the category, then on SKIP STRIPE, whose layer STRIPE the drawing lacks.
                    Dim tree = Ctl(Of TreeView)(p, "TreeViewPayItems")
                    ' The category node is not an item: OK shows a message and the window stays
                    ' open.
                    tree.SelectedNode = tree.Nodes(0)
                    Click(p, "ButtonOK_Click")
                    pickOpen = p.Visible
                    ' SKIP STRIPE names layer STRIPE, which the drawing lacks, so the layer list
                    ' is left enabled.
                    tree.SelectedNode = tree.Nodes(0).Nodes(1)
                    Click(p, "ButtonOK_Click")
                End Sub)))
        driver.On(Of formSubLine)(
            Sub(f) opened.Add(f).BeginInvoke(New Action(
                Sub()
                    Try
                        Click(f, "buttonPayItem_Click")
                    Catch ex As Exception
                        failed = ex
                    End Try
                    layersFree = Ctl(Of ComboBox)(f, "comboBoxLayers").Enabled
                    ' "abc" is not a number: Add keeps the window open and shows no message, as
                    ' the two-message check below confirms.
                    Ctl(Of TextBox)(f, "textboxOffset").Text = "abc"
                    Click(f, "buttonAdd_Click")
                    subLineOpen = f.Visible
                    ' With a valid offset the second Add succeeds and closes the window.
                    Ctl(Of TextBox)(f, "textboxOffset").Text = "4"
                    Click(f, "buttonAdd_Click")
                End Sub)))
        Click(form, "buttonAdd_Click")
        Assert.Null(failed)
        Assert.True(pickOpen)
        Assert.True(layersFree)
        Assert.True(subLineOpen)
        Assert.Equal({"Please select a payitem.", "Selected payitem's layer not found in drawing.  Please add the layer to the drawing."}, driver.Messages)
        Dim subLine = Assert.Single(formMLine.MLine.SubLines)
        ' The layer stays "0", the list's first entry, since the item's layer was not found.
        Assert.Equal((4.0, "0", "0710 11201"), (subLine.Offset, subLine.Layer, subLine.PayItemId))
    End Sub

    <Fact>
    Public Sub SaveNewOpen_KeepTheSubLinesInTheDefinitionFile()
        Dim form = Start()
        ' Arguments: name, pay item (none here), layer and offset in feet.
        formMLine.MLine.SubLines.Add(New classSubLine("Edge", Nothing, "EDGE", 5))
        formMLine.MLine.SubLines.Add(New classSubLine("Lane", Nothing, "STRIPE (10-30)", 12))
        Dim file As String = Path.Combine(dir, "twolines.xml")
        ' The same path answers both the save and the open dialog.
        driver.OnFileDialog(Function(d) file)
        Click(form, "buttonSave_Click")
        ' After saving, the window title ends with the file name.
        Assert.EndsWith(" - twolines.xml", form.Text)
        Assert.Contains("<Layer>STRIPE (10-30)</Layer>", IO.File.ReadAllText(file))
        Click(form, "buttonNew_Click")
        Assert.Empty(formMLine.MLine.SubLines)
        ' Open reads back the file just saved, restoring both sub-lines and the grid rows.
        Click(form, "buttonOpen_Click")
        Assert.Equal({"Edge", "Lane"}, formMLine.MLine.SubLines.Select(Function(s) s.Name))
        Assert.Equal(2, Ctl(Of DataGridView)(form, "DataGridView1").Rows.Count)
    End Sub

    <Fact>
    Public Sub Draw_OffsetsEachSubLineToTheCursorSideOnItsLayerWithThePayItemXData()
        Dim form = Start()
        Answers.Enqueue(lHandle)
        Click(form, "buttonSelectEntity_Click")
        formMLine.MLine.SubLines.Add(New classSubLine("Far", Nothing, "STRIPE (10-30)", 10))
        formMLine.MLine.SubLines.Add(New classSubLine("Edge", PayItem("0710 11101"), "EDGE", 5))
        Ctl(Of CheckBox)(form, "CheckBoxEraseEntity").Checked = True
        ' (50,-3) lies below L's first segment, so every offset goes to that side: Edge at 5 gives
        ' (0,-5) (105,-5) (105,100), and Far at 10 gives (0,-10) (110,-10) (110,100).
        Answers.Enqueue("50,-3")
        Click(form, "buttonDraw_Click")
        ' Sorting by layer puts EDGE before "STRIPE (10-30)".
        Dim lines = Drawn().OrderBy(Function(p) p.Layer).ToList()
        Assert.Equal(2, lines.Count)
        Assert.Equal(("EDGE", "0,-5 105,-5 105,100"), (lines(0).Layer, Vertices(lines(0))))
        Assert.Equal(("STRIPE (10-30)", "0,-10 110,-10 110,100"), (lines(1).Layer, Vertices(lines(1))))
        Assert.Contains("PayItem=0710 11101", lines(0).GetXDataForApplication("ZalroRa").AsArray().Select(Function(v) v.Value.ToString()))
        ' Only the sub-line with a pay item gets the ZalroRa xdata; Far has none.
        Assert.Null(lines(1).GetXDataForApplication("ZalroRa"))
        Assert.True(lines(0).Plinegen)
        ' The erase box was checked, so L is gone and the selection is cleared.
        Assert.True(IsErased(lHandle))
        Assert.Equal("", Ctl(Of Label)(form, "labelSelectedEntity").Text)
    End Sub

    <Fact>
    Public Sub Draw_CursorOnTheOtherSideOffsetsToThatSide()
        Dim form = Start()
        Answers.Enqueue(sHandle)
        Click(form, "buttonSelectEntity_Click")
        formMLine.MLine.SubLines.Add(New classSubLine("Edge", Nothing, "EDGE", 5))
        ' (40,7) lies above S, so the 5 offset goes to +y; the erase box is left unchecked, so S
        ' stays.
        Answers.Enqueue("40,7")
        Click(form, "buttonDraw_Click")
        Assert.Equal("0,5 100,5", Vertices(Drawn().Single()))
        Assert.False(IsErased(sHandle))
    End Sub

    <Fact>
    Public Sub Draw_ASkipStripeEndsOnAWholeStripeAndGapCycle()
        ' Layer "STRIPE (10-30)": a 10 stripe and a 30 gap; on a 100 long line the last whole stripe ends at 90.
        Dim form = Start()
        Answers.Enqueue(sHandle)
        Click(form, "buttonSelectEntity_Click")
        ' Stripes fall at 0-10, 40-50 and 80-90; the next would start at 120, past the 100 length,
        ' so the line ends at 90.
        formMLine.MLine.SubLines.Add(New classSubLine("Skip", PayItem("0710 11201"), "STRIPE (10-30)", 5))
        Answers.Enqueue("40,-7")
        Click(form, "buttonDraw_Click")
        Assert.Equal("0,-5 90,-5", Vertices(Drawn().Single()))
    End Sub

    <Fact>
    Public Sub Draw_ASkipStripeShorterThanOneStripeIsDrawnWhole()
        ' Layer "STRIPE (10-30)": the picked range, 6 long, is shorter than one 10 stripe.
        Dim form = Start()
        Answers.Enqueue(sHandle)
        Click(form, "buttonSelectEntity_Click")
        Answers.Enqueue("0,-1")
        ' The two picks at x = 0 and x = 6 set a range 6 long on S.
        ModalDriver.Call(form, "ButtonSelectStationRange_Click", Ctl(Of Button)(form, "ButtonSelectBeginPoint"), EventArgs.Empty)
        Answers.Enqueue("6,-1")
        ModalDriver.Call(form, "ButtonSelectStationRange_Click", Ctl(Of Button)(form, "ButtonSelectEndPoint"), EventArgs.Empty)
        formMLine.MLine.SubLines.Add(New classSubLine("Skip", PayItem("0710 11201"), "STRIPE (10-30)", 5))
        Answers.Enqueue("40,-7")
        Click(form, "buttonDraw_Click")
        Assert.Equal("0,-5 6,-5", Vertices(Drawn().Single()))
    End Sub

    <Fact>
    Public Sub Draw_AStationThatCannotBeReadDrawsNothingAndSaysSo()
        Dim form = Start()
        Answers.Enqueue(clHandle)
        Click(form, "buttonSelectEntity_Click")
        formMLine.MLine.SubLines.Add(New classSubLine("Edge", Nothing, "EDGE", 5))
        ' "02+x" cannot be read as a station.
        Ctl(Of TextBox)(form, "TextBoxEndPoint").Text = "02+x"
        Answers.Enqueue("40,45")
        Click(form, "buttonDraw_Click")
        Assert.Empty(Drawn())
        Assert.Equal({"The begin or end station could not be read."}, driver.Messages)
    End Sub

    <Fact>
    Public Sub PickStation_TheCursorLabelKeepsTwoDecimals()
        Dim form = Start()
        Answers.Enqueue(clHandle)
        Click(form, "buttonSelectEntity_Click")
        Answers.Enqueue("5.5,60")
        ModalDriver.Call(form, "ButtonSelectStationRange_Click", Ctl(Of Button)(form, "ButtonSelectBeginPoint"), EventArgs.Empty)
        ' The last drawing made by the cursor monitor during the pick holds the station label: x =
        ' 5.5 gives 105.5, "01+05.50".
        Dim label = session.ActiveDocument.Editor.LastMonitorDraw.Geometry.Drawn.OfType(Of DBText)().Single()
        Assert.Equal("01+05.50", label.TextString)
    End Sub

    <Fact>
    Public Sub Draw_WithNothingSelectedDrawsNothingAndTheWindowComesBack()
        Dim form = Start()
        formMLine.MLine.SubLines.Add(New classSubLine("Edge", Nothing, "EDGE", 5))
        ' Nothing is selected and no answers are queued, so Draw adds no polyline.
        Click(form, "buttonDraw_Click")
        Assert.Empty(Drawn())
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub RemoveSubLine_DropsTheSelectedRow()
        Dim form = Start()
        formMLine.MLine.SubLines.Add(New classSubLine("Edge", Nothing, "EDGE", 5))
        formMLine.MLine.SubLines.Add(New classSubLine("Lane", Nothing, "EDGE", 12))
        Click(form, "buttonNew_Click")
        formMLine.MLine.SubLines.Add(New classSubLine("Edge", Nothing, "EDGE", 5))
        formMLine.MLine.SubLines.Add(New classSubLine("Lane", Nothing, "EDGE", 12))
        ' Rebinding shows the two directly added sub-lines in the grid before a row is picked.
        ModalDriver.Call(form, "BindDataGrid")
        Dim grid = Ctl(Of DataGridView)(form, "DataGridView1")
        grid.ClearSelection()
        ' Only row 1 ("Lane") is selected, so Remove drops Lane alone.
        grid.Rows(1).Selected = True
        Click(form, "buttonRemove_Click")
        Assert.Equal({"Edge"}, formMLine.MLine.SubLines.Select(Function(s) s.Name))
    End Sub

    <Fact>
    Public Sub EditSubLine_DoubleClickReplacesTheRowInPlace()
        Dim form = Start()
        formMLine.MLine.SubLines.Add(New classSubLine("Edge", Nothing, "EDGE", 5))
        formMLine.MLine.SubLines.Add(New classSubLine("Lane", Nothing, "EDGE", 12))
        ModalDriver.Call(form, "BindDataGrid")
        Dim grid = Ctl(Of DataGridView)(form, "DataGridView1")
        ' The current cell picks which row the double-click edits.
        grid.CurrentCell = grid.Rows(0).Cells(0)
        driver.On(Of formSubLine)(
            Sub(f) opened.Add(f).BeginInvoke(New Action(
                Sub()
                    Ctl(Of TextBox)(f, "textboxName").Text = "Shoulder"
                    Ctl(Of TextBox)(f, "textboxOffset").Text = "7"
                    Click(f, "buttonEdit_Click")
                End Sub)))
        ' Double-click opens the sub-line window for the current row; its Edit button writes the
        ' changes back at the same index.
        Click(form, "DataGridView1_DoubleClick")
        Assert.Equal({"Shoulder", "Lane"}, formMLine.MLine.SubLines.Select(Function(x) x.Name))
        Assert.Equal(7.0, formMLine.MLine.SubLines(0).Offset)
    End Sub

    <Fact>
    Public Sub RefreshAlignments_ListsOnesAddedSince()
        Dim form = Start()
        Dim db = session.ActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
            ' An alignment added after the window opened shows up only once the list is filled
            ' again.
            ms.AppendEntity(New Autodesk.Civil.DatabaseServices.Alignment With {.Name = "SR 9"})
            tr.Commit()
        End Using
        ModalDriver.Call(form, "FillAssociatedAlignmentDropDownList")
        Assert.Equal({"None", "CL", "SR 9"}, CType(Ctl(Of ComboBox)(form, "comboBoxAssociateAlignment").DataSource, List(Of String)))
    End Sub

    <Theory>
    <InlineData("2'6""", "2.5")>
    <InlineData("3'", "3")>
    <InlineData("18""", "1.5")>
    <InlineData("x""", "x")>
    <InlineData("4.25", "4.25")>
    Public Sub FeetAndInches_BecomeDecimalFeet(text As String, feet As String)
        Assert.Equal(feet, classUtiles.ConvertFeetAndInchesToDecimalFeet(text))
    End Sub

    <Fact>
    Public Sub SubLines_SortByOffset()
        Dim lines As New List(Of classSubLine) From {New classSubLine("b", Nothing, "0", 12), New classSubLine("a", Nothing, "0", -3), Nothing}
        ' The Nothing entry is removed before sorting; the check below shows any sub-line compares
        ' as greater than Nothing.
        lines.RemoveAt(2)
        lines.Sort()
        ' Sorted by offset: -3 ("a") comes before 12 ("b").
        Assert.Equal({"a", "b"}, lines.Select(Function(s) s.Name))
        Assert.Equal(1, lines(0).CompareTo(Nothing))
    End Sub
End Class

Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports EntityManagerCore
Imports Xunit

''' <summary>Pay item exceptions: the entities whose pay item is missing from the database or differs from it, and the
''' window's Remove.</summary>
Public Class ExceptionsTests
    Inherits EntityManagerSession

    ''' <summary>
    ''' The drawing file is edited directly before the session opens it, so the unknown pay item is
    ''' already on disk when EMX loads; the exceptions window must then list only the circle, not
    ''' the entity that gets a known pay item.
    ''' </summary>
    <Fact>
    Public Sub Exceptions_ListsUnknownPayItemsAndRemovesTheChecked()
        ' The circle carries a pay item the database does not have.
        Dim db As New Database(False, True)
        ' Database(False, True) builds no default drawing and has no document, so it holds exactly
        ' what ReadDwgFile loads from the test's drawing.
        db.ReadDwgFile(Drawing, FileOpenMode.OpenForReadAndReadShare, False, Nothing)
        Using tr = db.TransactionManager.StartTransaction()
            ' The application name must be in the RegApp table before xdata naming it can be set
            ' on an entity, so it is added first.
            CType(tr.GetObject(db.RegAppTableId, OpenMode.ForWrite), RegAppTable).Add(New RegAppTableRecord With {.Name = "ZalroRa"})
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
            ' ElementAt(1) is the second entity of model space, the same one read back as e(1) at
            ' the end.
            Dim circle = CType(tr.GetObject(ms.Cast(Of ObjectId)().ElementAt(1), OpenMode.ForWrite), Entity)
            ' Group code 1001 names the application, 1070 is a 16-bit integer and 1000 are
            ' strings; "0999  9" is a pay item the configured databases lack.
            circle.XData = New ResultBuffer(New TypedValue(1001, "ZalroRa"), New TypedValue(1070, 2),
                                            New TypedValue(1000, "PayItem=0999  9"), New TypedValue(1000, "Description=MADE UP"))
            tr.Commit()
        End Using
        ' Saving over the same file is what lets the session started by Driver see the edit.
        db.SaveAs(Drawing, DwgVersion.Current)
        Dim h = EntityHandles()
        Dim rows As ListViewItem()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0110  1  1")
            ' The first entity gets a pay item that does exist, so the single row proves known pay
            ' items are not reported.
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            ModalDriver.Call(moduleMain.frmMain, "PayItemExceptionsToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Dim list = Member(Of ListView)(moduleMain.frmPayItemExceptions, "ListViewSelectedPayitems")
            rows = list.Items.Cast(Of ListViewItem)().ToArray()
            Assert.Equal(1, rows.Length)
            ' Column 1 holds the pay item and column 5 the reason.
            Assert.Equal("0999  9", rows(0).SubItems(1).Text)
            Assert.Contains("Pay Item not found.", rows(0).SubItems(5).Text)
            rows(0).Checked = True
            ' Remove acts on checked rows, which is why the row is checked first.
            ModalDriver.Call(moduleMain.frmPayItemExceptions, "RemovePayItemToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Assert.Empty(list.Items)
            moduleMain.frmPayItemExceptions.Close()
            ' SAVE writes the removal to the file, so Entities(Drawing) can see it after the
            ' session ends.
            Type("SAVE")
        End Using
        Dim e = Entities(Drawing)
        ' The circle may keep no xdata at all, so a null XData is read as an empty array rather
        ' than failing the check.
        Assert.DoesNotContain(If(e(1).XData?.AsArray(), New TypedValue() {}), Function(v) CStr(v.Value) = "PayItem=0999  9")
        Assert.Contains(e(0).XData.AsArray(), Function(v) CStr(v.Value) = "PayItem=0110  1  1")
    End Sub
End Class

Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports AutodeskHost
Imports EntityManagerCore
Imports Xunit

''' <summary>Area labels: an mtext "ID handle\PArea ..." names the hatch it labels; the label finds the area, and deleting
''' the label removes both.</summary>
Public Class LabelTests
    Inherits EntityManagerSession

    ''' <summary>Adds a hatch with a pay item and its label to the test's drawing; returns their handles.</summary>
    Private Function LabelledArea() As (area As String, label As String)
        ' Both entities are added to the file in one transaction and saved before any session
        ' starts, so the command under test reads them from disk.
        Dim db As New Database(False, True)
        db.ReadDwgFile(Drawing, FileOpenMode.OpenForReadAndReadShare, False, Nothing)
        Dim area, label As String
        Using tr = db.TransactionManager.StartTransaction()
            Dim apps = CType(tr.GetObject(db.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            ' Registered before any xdata names the application.
            apps.Add(New RegAppTableRecord With {.Name = "ZalroRa"})
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
            Dim h As New Hatch()
            ' A handle is only assigned once the hatch is in the database, so the area handle is
            ' read after AppendEntity.
            ms.AppendEntity(h)
            h.XData = New ResultBuffer(New TypedValue(1001, "ZalroRa"), New TypedValue(1000, "PayItem=0285  7"))
            area = h.Handle.ToString()
            ' "\P" is the mtext paragraph break; the first paragraph "ID " plus the hatch handle
            ' is the link, e.g. a hatch handle "2A1" gives "ID 2A1\PArea 12.00 SY".
            Dim m As New MText With {.Contents = "ID " & area & "\PArea 12.00 SY", .Location = New Point3d(5, 5, 0)}
            ms.AppendEntity(m)
            ' The label carries the same pay item as its area.
            m.XData = New ResultBuffer(New TypedValue(1001, "ZalroRa"), New TypedValue(1000, "PayItem=0285  7"))
            label = m.Handle.ToString()
            tr.Commit()
        End Using
        db.SaveAs(Drawing, DwgVersion.Current)
        Return (area, label)
    End Function

    <Fact>
    Public Sub IdentifyAreaFromLabel_FindsTheAreaTheLabelNames()
        Dim x = LabelledArea()
        Using d = Driver()
            Run("EMX")
            ' The label's handle is typed as the answer to the command's pick prompt.
            Type("PELTELIN_EMX_IdentifyAreaFromLabel", x.label)
            Assert.Null(Session.LastError)
        End Using
        ' CurrentObjectID ends up on the hatch even though the mtext was the entity picked.
        Assert.Equal(x.area, moduleMain.CurrentObjectID.Handle.ToString())
        ' The palette lists the area's pay items.
        Dim rows = Member(Of ListView)(moduleMain.frmMain, "ListViewProperties").Items.Cast(Of ListViewItem)()
        ' The pay item may be in a row's text or in its second column, so either is accepted.
        Assert.Contains(rows, Function(r) r.Text.Contains("0285  7") OrElse (r.SubItems.Count > 1 AndAlso r.SubItems(1).Text.Contains("0285  7")))
    End Sub

    <Fact>
    Public Sub DeleteLabelArea_RemovesTheLabelAndItsArea()
        Dim x = LabelledArea()
        ' Counting first lets the last check prove exactly two entities were removed, not more.
        Dim before = EntityHandles()
        Using d = Driver()
            Run("EMX")
            ' SAVE runs in the same session, so the deletions are on disk for EntityHandles.
            Type("PELTELIN_EMX_DeleteLabelArea", x.label, "SAVE")
        End Using
        Dim left = EntityHandles()
        Assert.DoesNotContain(x.label, left)
        Assert.DoesNotContain(x.area, left)
        Assert.Equal(before.Length - 2, left.Length)
    End Sub
End Class

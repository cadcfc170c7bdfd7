' Shows QC inspection results in a grid, one row per entity that broke a drawing standard, and
' lets the user act on the rows through a context menu. Each row holds the entity's object id as
' text in column 6. The zoom, fix and exception actions parse that text back into an ObjectId and
' open the entity in a transaction. When a change commits, they remove the row and decrement
' errorEntities, from which the compliance percentage is recomputed against totalEntities.
' Exceptions are kept per rule in a comma-separated file in an eng_data folder beside the drawing;
' the file is loaded whole, added to and rewritten whole. Changing the grid selection or closing
' the form clears AutoCAD's implied selection.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports AutoCADApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports System.IO

''' <summary>
''' Column layout the handlers rely on: 0 layout, 1 object type, 2 level, 3 color, 4 weight, 5 line
''' type, 6 object id text, 7 file name, 8 active layer.
''' </summary>
Public Class frmDataGridView
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Count of rows still flagged as errors. Every handler that removes a row subtracts one, and
    ''' QCPercent reads it against totalEntities.
    ''' </summary>
    Public errorEntities As Integer
    ''' <summary>
    ''' Number of entities checked, used as the denominator of the compliance percentage; nothing in
    ''' this form changes it.
    ''' </summary>
    Public totalEntities As Integer
    Public activefilename As String
    ''' <summary>
    ''' Rule name shown at the end of the status label text after fixes and exceptions.
    ''' </summary>
    Public rulefilename As String
    Public layerList As SortedList(Of String, String)
    ''' <summary>
    ''' Cap on exceptions per rule file. Creation is refused once the loaded list reaches this
    ''' count, and loadExceptions stops reading once its list holds more than this many.
    ''' </summary>
    Private Const maxExceptions As Integer = 10 'less than 11
    ''' <summary>
    ''' Set when the context menu closes and cleared on its first paint, so the menu items are
    ''' reconfigured once per opening rather than on every repaint.
    ''' </summary>
    Public repaintContextMenu As Boolean = True
    ''' <summary>
    ''' Entity most recently zoomed to and highlighted by the row handlers; it is assigned inside a
    ''' transaction that ends right after.
    ''' </summary>
    Public ent As Entity
    ''' <summary>
    ''' Zooms to and highlights the entity of the current row, but only when exactly one row is
    ''' selected; with several rows selected, nothing happens.
    ''' </summary>
    Private Sub menuitemZoomTo_Click(sender As Object, e As EventArgs) Handles menuitemZoomTo.Click
        Dim selRowCount As Integer = DataGridView1.SelectedRows.Count
        If selRowCount = 1 Then
            ' Uses CurrentRow, which the right-click handler moves onto the clicked row before the
            ' menu opens.
            Dim index As Integer = DataGridView1.CurrentRow.Index
            ' Each read calls ToString on the cell value, so all nine cells must hold a value for
            ' the handler to get past these lines.
            Dim Layout As String = DataGridView1.Rows(index).Cells(0).Value.ToString
            Dim ObjType As String = DataGridView1.Rows(index).Cells(1).Value.ToString
            Dim Level As String = DataGridView1.Rows(index).Cells(2).Value.ToString
            Dim Color As String = DataGridView1.Rows(index).Cells(3).Value.ToString
            Dim Weight As String = DataGridView1.Rows(index).Cells(4).Value.ToString
            Dim LType As String = DataGridView1.Rows(index).Cells(5).Value.ToString
            Dim objID As String = DataGridView1.Rows(index).Cells(6).Value.ToString
            Dim fname As String = DataGridView1.Rows(index).Cells(7).Value.ToString
            Dim actlayer As String = DataGridView1.Rows(index).Cells(8).Value.ToString
            ' AutoCAD runtime exceptions raised from here to the commit are swallowed without a
            ' message, leaving the view as it was.
            Try
                Dim tid As ObjectId = StrToObjectID(objID)
                Dim tr1 As Transaction = AutoCADApp.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
                Using tr1
                    ' Opened only for read, since zooming and highlighting change no entity data.
                    ent = TryCast(tr1.GetObject(tid, OpenMode.ForRead), Entity)
                    ' Bounds is nullable, and reading Value on an entity without extents throws.
                    Dim ext As Extents3d = ent.Bounds.Value
                    ZoomExtents(ent)
                    AutoCADApp.DocumentManager.MdiActiveDocument.Editor.Regen()
                    ent.Highlight()
                    tr1.Commit()
                End Using
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same zoom-and-highlight as Zoom To, triggered by double-clicking a row header. ColumnIndex
    ''' -1 marks the row header column, and RowIndex -1, the column header row, is excluded.
    ''' </summary>
    Private Sub DataGridView1_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDoubleClick
        If e.ColumnIndex = -1 And e.RowIndex <> -1 Then
            Dim index As Integer = e.RowIndex
            Dim Layout As String = DataGridView1.Rows(index).Cells(0).Value.ToString
            Dim ObjType As String = DataGridView1.Rows(index).Cells(1).Value.ToString
            Dim Level As String = DataGridView1.Rows(index).Cells(2).Value.ToString
            Dim Color As String = DataGridView1.Rows(index).Cells(3).Value.ToString
            Dim Weight As String = DataGridView1.Rows(index).Cells(4).Value.ToString
            Dim LType As String = DataGridView1.Rows(index).Cells(5).Value.ToString
            Dim objID As String = DataGridView1.Rows(index).Cells(6).Value.ToString
            Dim fname As String = DataGridView1.Rows(index).Cells(7).Value.ToString
            Dim actlayer As String = DataGridView1.Rows(index).Cells(8).Value.ToString
            Try
                Dim tid As ObjectId = StrToObjectID(objID)
                Dim tr1 As Transaction = AutoCADApp.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
                Using tr1
                    ent = TryCast(tr1.GetObject(tid, OpenMode.ForRead), Entity)
                    Dim ext As Extents3d = ent.Bounds.Value
                    ZoomExtents(ent)
                    AutoCADApp.DocumentManager.MdiActiveDocument.Editor.Regen()
                    ent.Highlight()
                    tr1.Commit()
                End Using
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Turns the id text stored in column 6 back into an ObjectId. Parentheses are stripped and the
    ''' rest is parsed as a 64-bit integer, so "(2036592)" becomes 2036592. Text that is not a whole
    ''' number after stripping makes Convert.ToInt64 throw.
    ''' </summary>
    Private Shared Function StrToObjectID(ByVal str As String) As ObjectId

        Dim tmp As String = str.Replace("(", "")
        tmp = tmp.Replace(")", "")
        StrToObjectID = New ObjectId(Convert.ToInt64(tmp))
    End Function
    ''' <summary>
    ''' Clears AutoCAD's implied (pickfirst) selection by passing an empty id array, then
    ''' regenerates the display; AutoCAD runtime errors are ignored.
    ''' </summary>
    Private Sub DeselectAll()
        Dim doc As Document = AutoCADApp.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Try
            Dim objs() As ObjectId = {}
            ed.SetImpliedSelection(objs)
            ed.Regen()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clears the drawing selection before disposing the form.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DeselectAll()
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Zooms to an entity that may sit in another layout. It locks the document, switches to the
    ''' layout reported by Utilities.GetLayoutName, then zooms to the entity's bounds. An empty
    ''' layout name skips the zoom entirely, and AutoCAD errors from the switch or the zoom are
    ''' shown in a message box.
    ''' </summary>
    Private Shared Sub ZoomExtents(ByVal ent As Entity)
        Dim doc As Document = AutoCADApp.DocumentManager.MdiActiveDocument
        ' The Using releases the document lock even if the layout switch or zoom throws.
        Using doc.LockDocument
            Dim layoutName As String = Utilities.GetLayoutName(ent)
            If layoutName <> "" Then
                Try
                    LayoutManager.Current.CurrentLayout = layoutName
                    ZoomExtents(ent.Bounds.Value)
                Catch ex2 As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox(ex2.Message)
                End Try
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Fits the current view to a box given in world coordinates, keeping the view's direction and
    ''' twist and adding a 20 percent margin on each axis.
    ''' </summary>
    Private Shared Sub ZoomExtents(ByVal ext As Extents3d)
        Dim doc As Document = AutoCADApp.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Try
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Using view As ViewTableRecord = ed.GetCurrentView()
                    ' The product built over these three lines maps display coordinates to world
                    ' ones: plane-to-world for the view direction, then a shift to the target,
                    ' then the twist rotation about the target.
                    Dim wcsToDcs As Matrix3d = Matrix3d.PlaneToWorld(view.ViewDirection)
                    wcsToDcs = Matrix3d.Displacement(view.Target - Point3d.Origin) * wcsToDcs
                    wcsToDcs = Matrix3d.Rotation(-view.ViewTwist, view.ViewDirection, view.Target) * wcsToDcs
                    ' Its inverse therefore carries world points into display coordinates, where X
                    ' and Y line up with the screen.
                    Dim dcsToWcs As Matrix3d = wcsToDcs.Inverse
                    ' Extents3d is a structure passed ByVal, so this transform changes only the
                    ' local copy, not the caller's extents.
                    ext.TransformBy(dcsToWcs)
                    Dim MaxPt As Point3d = ext.MaxPoint
                    Dim MinPt As Point3d = ext.MinPoint
                    ' Width over height of the current view; a 16:9 view gives about 1.78.
                    Dim scrnRatio As Double = view.Width / view.Height
                    Dim entHeight As Double = MaxPt.Y - MinPt.Y
                    Dim entWidth As Double = MaxPt.X - MinPt.X
                    ' If the box is wider than the screen shape allows, height is raised to match
                    ' the width. For example, a 100 by 20 box on a 16:9 view gives 100 > 35.6, so
                    ' height becomes 100 / 1.78 = 56.25.
                    If entWidth > scrnRatio * entHeight Then
                        entHeight = entWidth / scrnRatio
                    End If
                    Dim cen As New Point2d((MaxPt.X + MinPt.X) / 2.0, (MaxPt.Y + MinPt.Y) / 2.0)
                    ' Both sizes get a 20 percent margin; continuing the example, height 56.25
                    ' becomes 67.5 and width 100 becomes 120.
                    view.Height = entHeight + (entHeight * 0.2)
                    view.Width = entWidth + (entWidth * 0.2)
                    view.CenterPoint = cen
                    ed.SetCurrentView(view)
                    tr.Commit()
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("ZoomLineExtents Exception: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every selected row's entity onto a layer picked from a dialog. The dialog lists
    ''' standard levels for this drawing's base filename that already exist in its layer table, each
    ''' shown as "name (description)". On OK, each row's entity is opened for write and relayered,
    ''' and its symbology is optionally reset to ByLayer. The row is removed once its transaction
    ''' commits, and the status label is refreshed afterwards.
    ''' </summary>
    Private Sub menuItemFixLayer_Click(sender As Object, e As EventArgs) Handles menuItemFixLayer.Click
        Dim ll As New List(Of PELTELIN.CADD.Standards.Core.Domain.LevelData)

        Dim dlgX As New dlgLayers
        Dim filename As String
        Dim rulename As String
        If DataGridView1.SelectedRows.Count > 0 Then
            Try
                ' The loading form and wait cursor cover the GetLevels call, which looks up the
                ' levels for the drawing's base filename.
                If ll Is Nothing OrElse ll.Count < 1 Then
                    Dim fLoadingForm As New frmLayerLoading
                    fLoadingForm.Show()
                    fLoadingForm.Refresh()
                    Cursor.Current = Cursors.WaitCursor
                    ll = PELTELIN.CADD.Standards.Core.Levels.GetLevels(Utilities.StripToBaseFilename(AutoCADApp.DocumentManager.MdiActiveDocument.Name), True)
                    Cursor.Current = Cursors.Default
                    fLoadingForm.Dispose()
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' On an AutoCAD error the cursor is restored here, because the line that would
                ' have reset it was skipped.
                Cursor.Current = Cursors.Default
            End Try
            If ll IsNot Nothing Then
                ' Start a transaction
                Using acTrans As Transaction = AutoCADApp.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                    Dim acLyrTbl As New LayerTableRecord
                    Dim acLyrTblLuk As LayerTable = acTrans.GetObject(AutoCADApp.DocumentManager.MdiActiveDocument.Database.LayerTableId, OpenMode.ForRead)
                    For Each layerData As PELTELIN.CADD.Standards.Core.Domain.LevelData In ll
                        ' Only levels that already exist as layers in the drawing are offered, so
                        ' the user can pick only a layer the drawing already has.
                        If acLyrTblLuk.Has(layerData.LevelName) Then
                            dlgX.cmbxLayerSelector.Items.Add(layerData.LevelName & " (" & layerData.Description & ")")  'Adds layer name to dropdown menu in dialog box.
                        End If
                    Next
                    ' Close the transaction
                End Using
            Else

                ' When no levels came back the dialog still opens below, with an empty list.
                MsgBox("Legal layers for this file could not be determined" & Chr(10) & "Most likely cause is filename is not valid", MsgBoxStyle.Critical)
            End If
            filename = Utilities.StripToBaseFilename(AutoCADApp.DocumentManager.MdiActiveDocument.Name)
            rulename = PELTELIN.CADD.Standards.Core.Files.GetRuleName(filename)

            If dlgX.ShowDialog = DialogResult.OK Then
                ' Cancelling, or pressing OK with nothing chosen, leaves every entity unchanged.
                If dlgX.cmbxLayerSelector.SelectedItem IsNot Nothing Then
                    Dim selRowCount As Integer = DataGridView1.SelectedRows.Count
                    If selRowCount > 0 Then
                        Dim recordsToDelete As New List(Of Integer)
                        For Each dgsr As DataGridViewRow In DataGridView1.SelectedRows
                            Dim colChanged As Boolean = False
                            Dim rowChanged As Boolean = False
                            Dim doc As Document = AutoCADApp.DocumentManager.MdiActiveDocument
                            doc.LockDocument()
                            Dim db As Database = doc.Database
                            Dim ed As Editor = doc.Editor
                            Try

                                Using tr As Transaction = db.TransactionManager.StartTransaction
                                    Try
                                        ' Each row gets its own transaction, so a failure on one
                                        ' entity doesn't undo the commits already made for earlier
                                        ' rows.
                                        Dim tid As ObjectId = StrToObjectID(dgsr.Cells(6).Value)
                                        Dim ent1 As Entity = TryCast(tr.GetObject(tid, OpenMode.ForWrite), Entity)

                                        If dgsr.Cells(2).Value IsNot "" Then
                                            Dim newLayer As String = dlgX.cmbxLayerSelector.SelectedItem
                                            Dim parcnt As Integer
                                            Try
                                                ' The layer name is the item text before the first
                                                ' opening parenthesis, trimmed; "C-ROAD (Road
                                                ' edges)" yields "C-ROAD".
                                                parcnt = newLayer.IndexOf("(")
                                                newLayer = newLayer.Substring(0, parcnt)
                                                newLayer = newLayer.Trim
                                                ent1.Layer = newLayer     'Sets Layer to the one selected from dropdown box.

                                                ' rowChanged is set only after the layer assignment
                                                ' succeeds, so a row whose entity refuses the new
                                                ' layer is neither committed nor removed.
                                                rowChanged = True

                                            Catch ex3 As Autodesk.AutoCAD.Runtime.Exception
                                            End Try

                                            ' The picked level's flags decide which properties
                                            ' follow the layer, and the by-level checkbox forces
                                            ' all three regardless of the flags.
                                            Dim lDataX As PELTELIN.CADD.Standards.Core.Domain.LevelData = PELTELIN.CADD.Standards.Core.Levels.GetLevel(newLayer)
                                            If lDataX IsNot Nothing Then
                                                If lDataX.IsByLevelColor Or lDataX.IsByLevelLineStyle Or lDataX.IsByLevelWeight Or cbByLevel.Checked Then
                                                    If cbByLevel.Checked Then
                                                        ' Color index 256 with the ByLayer method is
                                                        ' AutoCAD's ByLayer color.
                                                        ent1.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 256)
                                                        ent1.LineWeight = LineWeight.ByLayer
                                                        ent1.Linetype = "ByLayer"
                                                    Else
                                                        If lDataX.IsByLevelColor Then
                                                            ent1.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 256)
                                                        End If
                                                        If lDataX.IsByLevelWeight Then
                                                            ent1.LineWeight = LineWeight.ByLayer
                                                        End If
                                                        If lDataX.IsByLevelLineStyle Then
                                                            ent1.Linetype = "ByLayer"
                                                        End If

                                                    End If

                                                End If
                                            End If
                                        End If

                                        ' Commit, row removal and the error-count decrement happen
                                        ' together. If the commit throws, the row stays and the
                                        ' count is unchanged.
                                        If rowChanged Then

                                            Try
                                                tr.Commit()
                                                colChanged = True
                                                recordsToDelete.Add(dgsr.Index)
                                                DataGridView1.Rows.Remove(dgsr)
                                                errorEntities = errorEntities - 1
                                            Catch ex3 As Autodesk.AutoCAD.Runtime.Exception
                                            End Try

                                        End If

                                    Catch ex3 As Autodesk.AutoCAD.Runtime.Exception
                                    End Try

                                End Using
                            Catch ex4 As Autodesk.AutoCAD.Runtime.Exception
                                MsgBox("Fix Entity Exception: " & ex4.Message)
                            End Try
                        Next

                        ' Recomputed once after all rows; for example, 3 errors left out of 7
                        ' checked shows 57%.
                        Dim pct As Integer = QCPercent(errorEntities, totalEntities)
                        lblStatus.Text = "QC Compliance: " & pct.ToString & "%   (" & errorEntities.ToString + " error(s) out of " + totalEntities.ToString + " entities checked)  Rule: " + rulefilename
                    End If
                Else
                    MsgBox("No layer selected, no entities modified", MsgBoxStyle.Information)
                End If
            End If
            ' Regenerates whether or not the dialog was accepted, as long as rows were selected.
            AutoCADApp.DocumentManager.MdiActiveDocument.Editor.Regen()
        End If
    End Sub
    ''' <summary>
    ''' Walks the drawing's layer table in a transaction of its own, opening each record for read
    ''' and counting them.
    ''' </summary>
    Private Function getLayers(ByVal rulefilename As String) As SortedList(Of String, String)
        Dim ll As New SortedList(Of String, String)
        Dim filename As String = Utilities.StripToBaseFilename(AutoCADApp.DocumentManager.MdiActiveDocument.Name)
        Dim layerTbl As Autodesk.AutoCAD.DatabaseServices.LayerTable
        Dim layerTblRcd As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord


        Dim trLayers As Transaction = AutoCADApp.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
        Using trLayers
            layerTbl = AutoCADApp.DocumentManager.MdiActiveDocument.Database.LayerTableId.GetObject(OpenMode.ForRead)
            Dim ltblEnum As SymbolTableEnumerator = layerTbl.GetEnumerator
            Dim cnt As Integer = 0
            Do While ltblEnum.MoveNext
                layerTblRcd = ltblEnum.Current.GetObject(OpenMode.ForRead)
                cnt = cnt + 1
            Loop
        End Using
        If ll IsNot Nothing Then
            Return ll
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Resets selected rows' symbology to ByLayer without touching their layer. The color, weight
    ''' and line type cells (columns 3 to 5) decide which properties are reset, and the level cell
    ''' (column 2) decides whether a row is handled at all. Each row runs in its own transaction and
    ''' is removed from the grid once the commit succeeds, after which the pass/fail label is
    ''' recomputed.
    ''' </summary>
    Private Sub menuItemFixSymbology_Click(sender As Object, e As EventArgs) Handles menuItemFixSymbology.Click
        Dim selRowCount As Integer = DataGridView1.SelectedRows.Count
        If selRowCount > 0 Then
            Dim recordsToDelete As New List(Of Integer)
            For Each dgsr As DataGridViewRow In DataGridView1.SelectedRows
                Dim colChanged As Boolean = False
                Dim rowChanged As Boolean = False
                Dim doc As Document = AutoCADApp.DocumentManager.MdiActiveDocument
                doc.LockDocument()
                Dim db As Database = doc.Database
                Dim ed As Editor = doc.Editor
                Try

                    Using tr As Transaction = db.TransactionManager.StartTransaction
                        Try
                            If dgsr.Cells(2).Value Is "" Then 'we don't want to alter the layer, just perhaps the props
                                Dim tid As ObjectId = StrToObjectID(dgsr.Cells(6).Value.ToString)
                                Dim ent1 As Entity = TryCast(tr.GetObject(tid, OpenMode.ForWrite), Entity)
                                If dgsr.Cells(3).Value IsNot "" Then
                                    ent1.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 256)
                                    rowChanged = True
                                End If
                                If dgsr.Cells(4).Value IsNot "" Then
                                    ent1.LineWeight = LineWeight.ByLayer
                                    rowChanged = True
                                End If
                                If dgsr.Cells(5).Value IsNot "" Then
                                    ent1.Linetype = "ByLayer"
                                    rowChanged = True
                                End If
                                ' With no property flagged nothing is committed, and the
                                ' transaction is discarded when the Using ends.
                                If rowChanged Then
                                    Try
                                        tr.Commit()
                                        colChanged = True
                                        recordsToDelete.Add(dgsr.Index)
                                        DataGridView1.Rows.Remove(dgsr)
                                        errorEntities = errorEntities - 1
                                    Catch ex3 As Autodesk.AutoCAD.Runtime.Exception

                                    End Try
                                End If
                            End If
                        Catch ex3 As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                    End Using
                    ' Regenerates after every row, not once at the end.
                    AutoCADApp.DocumentManager.MdiActiveDocument.Editor.Regen()
                Catch ex4 As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Fix Entity Exception: " & ex4.Message)

                End Try
            Next

            ' Pass/fail is judged against QCInspector.passFailPercentage: a compliance equal to it
            ' passes, and one below it fails.
            Dim pct As Integer = QCPercent(errorEntities, totalEntities)
            If pct < QCInspector.passFailPercentage Then
                lblCritical.Text = "QC Status: Failed (<" & QCInspector.passFailPercentage.ToString & "%)"
                lblCritical.ForeColor = System.Drawing.Color.Red
            Else
                lblCritical.Text = "QC Status: Passed (>=" & QCInspector.passFailPercentage.ToString & "%)"
                lblCritical.ForeColor = System.Drawing.Color.Green
            End If
        End If
    End Sub
    ''' <summary>
    ''' Percentage of checked entities without errors, rounded down. The error ratio is truncated to
    ''' four decimals, subtracted from 1, and the result is floored: 3 errors of 7 gives 0.428571,
    ''' then 0.4285, then 0.5715, then 57. A zero or negative error count gives 100, and errors
    ''' equal to the total give 0, both without dividing.
    ''' </summary>
    Private Function QCPercent(ByVal errorCount As Integer, ByVal entitycount As Integer) As Integer
        If errorCount > 0 And errorCount <> entitycount Then
            Dim quot As Double = errorCount / entitycount
            Dim pct As Double = 1 - Int(quot * 10000) / 10000
            pct = pct * 100
            Dim intPct As Integer = Int(pct)
            Return intPct
        ElseIf errorCount > 0 And errorCount = entitycount Then
            Return 0
        Else
            Return 100
        End If
    End Function
    ''' <summary>
    ''' Records selected rows as rule exceptions. It loads the exception list for the drawing's rule
    ''' and refuses when the list already holds maxExceptions entries. It does nothing when the
    ''' exception file exists and is read-only, and creates the eng_data folder beside the drawing
    ''' when needed. Each selected row not already covered is confirmed in a dialog. On OK, the
    ''' entity's layer, color, weight and line type become a new exception, and that row plus any
    ''' other row with the same four values is removed. The whole list is then written back.
    ''' </summary>
    Private Sub CreateExceptionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles menuItemCreateException.Click
        Dim exceptionCount As Integer = 0
        Dim exceptionFileChanged As Boolean = False
        Dim path As String = AutoCADApp.DocumentManager.MdiActiveDocument.Name
        Dim activeFilename1 = Utilities.StripToBaseFilename(path)
        Dim rulename As String = PELTELIN.CADD.Standards.Core.Files.GetRuleName(activeFilename1)
        Dim exceptions As New List(Of ruleExceptions)

        ' loadExceptions fills the list in place; a missing folder or file leaves it empty.
        loadExceptions(rulename, path, exceptions)

        If exceptions.Count < maxExceptions Then
            Dim fi As New FileInfo(path)
            Dim dirName As String = fi.DirectoryName
            Dim engData As String = dirName + "\eng_data"
            ' The path is <drawing folder>\eng_data\<rule>_exception.csv, built the same way in
            ' loadExceptions and writeExceptionFile.
            Dim exceptionfilename As String = engData + "\" + rulename + "_exception.csv"

            Dim dirInfo As New DirectoryInfo(dirName)
            Dim edirInfo As New DirectoryInfo(engData)
            fi = New FileInfo(exceptionfilename)
            ' A read-only existing file ends the handler here, with no message and no changes.
            If fi.Exists AndAlso fi.IsReadOnly Then
            Else

                Dim ecreated As Boolean = False

                ' When the folder is missing it is created and checked again; ecreated stays False
                ' if it still doesn't exist.
                If Not edirInfo.Exists Then
                    Try
                        System.IO.Directory.CreateDirectory(engData)
                        edirInfo = New DirectoryInfo(engData)
                        If edirInfo.Exists Then
                            ecreated = True
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        MsgBox("Exception in menuItemCreateException.click event:" & ex.Message)
                        ecreated = False
                    End Try
                Else
                    ecreated = True
                End If
                If Not ecreated Then
                    MsgBox("Exception cannot be created " + Chr(10) + "File: " + exceptionfilename + " cannot be created due to folder permissions", MsgBoxStyle.Exclamation)
                Else

                    ' exceptionCount tracks the list size as rows are added, so the cap also
                    ' applies within a single run.
                    exceptionCount = exceptions.Count
                    Dim selRowCount As Integer = DataGridView1.SelectedRows.Count
                    If selRowCount > 0 Then
                        Try
                            Cursor.Current = Cursors.WaitCursor
                            Try
                                For Each dgsr As DataGridViewRow In DataGridView1.SelectedRows
                                    ' Matching uses the row's active-layer cell (column 8)
                                    ' together with its color, weight and line type cells. A row
                                    ' already covered is removed without showing a dialog.
                                    If Not exceptionEntryExists(exceptions, dgsr.Cells(8).Value, dgsr.Cells(3).Value, dgsr.Cells(4).Value, dgsr.Cells(5).Value) Then
                                        ' Once the cap is reached, any remaining uncovered rows
                                        ' are left in the grid untouched.
                                        If exceptionCount < maxExceptions Then
                                            Try
                                                Dim ent1 As Entity
                                                Dim tid As ObjectId = StrToObjectID(dgsr.Cells(6).Value)
                                                Dim tr As Transaction = AutoCADApp.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
                                                Using tr
                                                    ' The dialog shows the entity's current properties
                                                    ' rather than the grid's text, and those same
                                                    ' properties are what the exception stores.
                                                    ent1 = TryCast(tr.GetObject(tid, OpenMode.ForRead), Entity)
                                                    Dim exceptionDlg As New frmException
                                                    exceptionDlg.lblModel.Text = dgsr.Cells(0).Value
                                                    exceptionDlg.lblElement.Text = dgsr.Cells(1).Value
                                                    exceptionDlg.lblLevel.Text = ent1.Layer
                                                    exceptionDlg.lblColor.Text = ent1.Color.ToString
                                                    exceptionDlg.lblWeight.Text = ent1.LineWeight.ToString
                                                    exceptionDlg.lblLineStyle.Text = ent1.Linetype.ToString
                                                    exceptionDlg.ShowDialog()
                                                    If exceptionDlg.DialogResult = DialogResult.OK Then
                                                        Dim newException As New ruleExceptions
                                                        newException.name = exceptionDlg.txtExceptionName.Text.Trim
                                                        newException.description = exceptionDlg.txtExceptionDescription.Text.Trim
                                                        newException.level = ent1.Layer
                                                        newException.color = ent1.Color.ToString
                                                        newException.weight = ent1.LineWeight.ToString
                                                        newException.linestyle = ent1.Linetype.ToString
                                                        exceptions.Add(newException)
                                                        exceptionCount = exceptionCount + 1
                                                        exceptionFileChanged = True
                                                        ' The confirmed row is removed first, then the sweep
                                                        ' below removes the other rows the new exception
                                                        ' also covers.
                                                        DataGridView1.Rows.Remove(dgsr)
                                                        errorEntities = errorEntities - 1

                                                        'remove any other rows that have the same layer, level, and weight and line style
                                                        Try
                                                            ' Iterates from the last row down so RemoveAt
                                                            ' doesn't shift the indices still to be visited.
                                                            ' Block sub-object rows are never compared or
                                                            ' removed by this sweep. Every other row's entity is
                                                            ' opened in the same transaction and compared on all
                                                            ' four property strings.
                                                            For i As Integer = DataGridView1.Rows.Count - 1 To 0 Step -1
                                                                If Not DataGridView1.Rows(i).Cells(1).Value.ToString.Contains("Block sub-object") Then
                                                                    Dim otherId As ObjectId = StrToObjectID(DataGridView1.Rows(i).Cells(6).Value)
                                                                    Dim ent2 As Entity = TryCast(tr.GetObject(otherId, OpenMode.ForRead), Entity)
                                                                    If ent2.Layer = newException.level AndAlso ent2.Color.ToString = newException.color AndAlso ent2.LineWeight.ToString = newException.weight AndAlso ent2.Linetype.ToString = newException.linestyle Then
                                                                        DataGridView1.Rows.RemoveAt(i)
                                                                        errorEntities = errorEntities - 1

                                                                    End If
                                                                End If
                                                            Next
                                                        Catch ex1 As Autodesk.AutoCAD.Runtime.Exception

                                                        End Try
                                                    Else
                                                        ' Cancelling the dialog stops processing the
                                                        ' remaining selected rows; exceptions already added
                                                        ' are still written.
                                                        Exit For
                                                    End If
                                                End Using
                                            Catch ex5 As Exception
                                            End Try
                                        End If
                                    Else
                                        DataGridView1.Rows.Remove(dgsr)
                                        errorEntities = errorEntities - 1

                                    End If
                                    ' The status label is refreshed after every row, whichever
                                    ' branch handled it.
                                    Dim pct As Integer = QCPercent(errorEntities, totalEntities)
                                    lblStatus.Text = "QC Compliance: " & pct.ToString & "%   (" & errorEntities.ToString + " error(s) out of " + totalEntities.ToString + " entities checked)  Rule: " + rulefilename
                                Next
                            Catch ex4 As Exception
                            End Try

                        Finally
                            Cursor.Current = Cursors.Default
                        End Try
                    End If
                    ' Writes the full list even when nothing was added, replacing the file's
                    ' contents.
                    writeExceptionFile(rulename, path, exceptions)
                End If
            End If

        Else
            MsgBox("Maximum number of exceptions (" & maxExceptions.ToString & ") exceeded for rule: " & rulename & Chr(10) & "Exception will not be created", MsgBoxStyle.Exclamation)
        End If
    End Sub
    ''' <summary>
    ''' Appends exceptions read from the rule's CSV to the given list. Lines are plain
    ''' comma-separated with no quoting, in the field order name, description, level, color, weight,
    ''' linestyle, matching what writeExceptionFile writes. Blank lines, lines with fewer than six
    ''' fields and lines with any of the six fields empty are skipped, and fields beyond six are
    ''' ignored. A missing eng_data folder or file adds nothing.
    ''' </summary>
    Public Shared Sub loadExceptions(ByVal rule As String, ByVal filepath As String, ByRef exceptionList As List(Of ruleExceptions))
        Dim fi As New FileInfo(filepath)
        Dim dirName As String = fi.DirectoryName
        Dim dirInfo As New DirectoryInfo(dirName + "\eng_data")
        If dirInfo.Exists Then
            Dim exceptionfilename As String = dirInfo.FullName + "\" + rule + "_exception.csv"
            Try
                fi = New FileInfo(exceptionfilename)
                If fi IsNot Nothing Then
                    If fi.Exists Then
                        Dim lineStr As String
                        Dim lineStrs() As String
                        Dim exLine As New ruleExceptions
                        Dim readerX As New StreamReader(fi.FullName)
                        ' The loop body runs at least once and ends when Peek reports no further
                        ' character.
                        Do
                            'ends when end of file reached
                            lineStr = readerX.ReadLine
                            If lineStr <> "" Then
                                lineStrs = lineStr.Split(",")
                                If lineStrs.Length >= 6 Then  'we have 6 fields in exceptiosn
                                    If (lineStrs(0) <> "" AndAlso lineStrs(1) <> "" AndAlso lineStrs(2) <> "") AndAlso (lineStrs(3) <> "" AndAlso lineStrs(4) <> "" AndAlso lineStrs(5) <> "") Then
                                        exLine = New ruleExceptions

                                        Try
                                            exLine.name = lineStrs(0)
                                            exLine.description = lineStrs(1)
                                            exLine.level = lineStrs(2)
                                            exLine.color = lineStrs(3)
                                            exLine.weight = lineStrs(4)
                                            exLine.linestyle = lineStrs(5)
                                            ' The check runs before each add, so with
                                            ' maxExceptions at 10 an add at count 10 is still
                                            ' allowed, and the list can reach 11 before reading
                                            ' stops.
                                            If exceptionList.Count <= maxExceptions Then
                                                exceptionList.Add(exLine)
                                            Else
                                                Exit Do
                                            End If
                                        Catch ex2 As Autodesk.AutoCAD.Runtime.Exception
                                        End Try
                                    Else
                                        'eliminate any records where exceptionname, or level, color/weight / style is blank
                                    End If
                                End If
                            End If
                        Loop Until readerX.Peek = -1
                        readerX.Close()
                    End If
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try


        End If

    End Sub
    ''' <summary>
    ''' Case-insensitive match on level, color, weight and line type. Name and description play no
    ''' part, so two exceptions that differ only in name count as the same entry.
    ''' </summary>
    Private Function exceptionEntryExists(exceptionList As List(Of ruleExceptions), levelName As String, color As String, weight As String, linetype As String) As Boolean
        For Each exist As ruleExceptions In exceptionList
            If exist.level.ToLower = levelName.ToLower AndAlso exist.color.ToLower = color.ToLower AndAlso exist.weight.ToLower = weight.ToLower AndAlso exist.linestyle.ToLower = linetype.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Rewrites the rule's exception file from the list, deleting any existing file first so none
    ''' of its old lines survive. Each exception goes on its own line, in the field order
    ''' loadExceptions reads.
    ''' </summary>
    Private Sub writeExceptionFile(ByVal rule As String, ByVal filepath As String, exceptionList As List(Of ruleExceptions))
        Dim fi As New FileInfo(filepath)
        Dim dirName As String = fi.DirectoryName
        Dim exceptionfilename As String = dirName + "\eng_data\" + rule + "_exception.csv"
        Try
            fi = New FileInfo(exceptionfilename)
            If fi IsNot Nothing Then
                If fi.Exists Then
                    fi.Delete()
                End If
                Using writerX As StreamWriter = New StreamWriter(fi.FullName)
                    For Each excep As ruleExceptions In exceptionList
                        Dim line As String = excep.name + "," + excep.description + "," + excep.level + "," + excep.color + "," + excep.weight + "," + excep.linestyle
                        writerX.WriteLine(line)
                    Next

                End Using
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub
    Private Sub cmsQCFix_VisibleChanged(sender As Object, e As EventArgs) Handles cmsQCFix.VisibleChanged


    End Sub

    Private Sub cmsQCFix_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsQCFix.Opening

    End Sub

    ''' <summary>
    ''' Clears the drawing's implied selection whenever the form closes, however it was closed.
    ''' </summary>
    Private Sub frmDataGridView_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        DeselectAll()
    End Sub

    ''' <summary>
    ''' On a right-click while one row is selected, the clicked row's first cell becomes current, so
    ''' CurrentRow, which Zoom To reads, follows the pointer.
    ''' </summary>
    Private Sub DataGridView1_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDown
        If DataGridView1.SelectedRows.Count = 1 Then
            If e.RowIndex >= 0 AndAlso e.RowIndex <= DataGridView1.RowCount Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    DataGridView1.CurrentCell = DataGridView1(0, e.RowIndex)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Any change of grid selection clears the drawing's implied selection and regenerates the
    ''' display.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        DeselectAll()

    End Sub


    ''' <summary>
    ''' Configures the context menu for the current selection on its first paint after opening; a
    ''' row counts as a block row when column 1 contains "block sub-object", ignoring case. One
    ''' ordinary row enables every item, while one block row leaves only a disabled explanation.
    ''' With several rows, Zoom To is hidden and Create Exception is disabled with explanatory text,
    ''' and the fix items are hidden only when a block row is among them. With no rows, the menu is
    ''' hidden.
    ''' </summary>
    Private Sub cmsQCFix_Paint(sender As Object, e As PaintEventArgs) Handles cmsQCFix.Paint
        If repaintContextMenu Then
            menuitemZoomTo.Visible = True
            repaintContextMenu = False

            If DataGridView1.SelectedRows.Count = 1 Then
                If DataGridView1.SelectedRows(0).Cells(1).Value.ToString.ToLower.Contains("block sub-object") Then
                    menuItemFixLayer.Visible = False
                    menuItemFixSymbology.Visible = False
                    menuItemCreateException.Visible = True
                    menuItemCreateException.Enabled = False
                    menuitemZoomTo.Visible = False
                    menuItemCreateException.Text = "Exceptions for block references or block sub-objects cannot be made"
                Else
                    menuItemCreateException.Visible = True
                    menuItemCreateException.Enabled = True
                    menuItemCreateException.Text = "Create Exception"
                    menuItemFixLayer.Visible = True
                    menuItemFixSymbology.Visible = True
                    menuitemZoomTo.Visible = True
                End If
            ElseIf DataGridView1.SelectedRows.Count > 0 Then
                menuitemZoomTo.Visible = False
                Dim blockspresent As Boolean = False
                For Each dg As DataGridViewRow In DataGridView1.SelectedRows
                    If dg.Cells(1).Value.ToString.ToLower.Contains("block sub-object") Then
                        blockspresent = True
                        Exit For
                    End If
                Next
                If blockspresent Then
                    menuItemCreateException.Visible = True
                    menuItemCreateException.Enabled = False
                    menuItemCreateException.Text = "Selection contains block reference objects, corrections to block objects can not be made"
                    menuItemFixLayer.Visible = False
                    menuItemFixSymbology.Visible = False
                    ' The menu is widened to the measured explanation text plus 16 pixels so the
                    ' long label is not cut off.
                    Dim CreateExceptionTextSize As System.Drawing.Size = Windows.Forms.TextRenderer.MeasureText(menuItemCreateException.Text, menuItemCreateException.Font)
                    cmsQCFix.Width = CreateExceptionTextSize.Width + 16
                Else
                    menuItemCreateException.Visible = True
                    menuItemCreateException.Enabled = False
                    menuItemCreateException.Text = "Selection contains multiple errors types, exceptions can only be created for single symbology errors"
                    menuItemFixLayer.Visible = True
                    menuItemFixSymbology.Visible = True
                    Dim CreateExceptionTextSize As System.Drawing.Size = Windows.Forms.TextRenderer.MeasureText(menuItemCreateException.Text, menuItemCreateException.Font)
                    cmsQCFix.Width = CreateExceptionTextSize.Width + 16
                End If
            Else
                cmsQCFix.Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Arms the next paint to reconfigure the menu for whatever is selected then.
    ''' </summary>
    Private Sub cmsQCFix_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles cmsQCFix.Closed
        repaintContextMenu = True
    End Sub
End Class

' Drives an AutoCAD/Civil 3D window for building a multi-line pattern of offset sublines, picking
' a base curve or alignment with a begin and end point, and drawing the pattern along it. The
' Shared fields carry the state: MLine holds the pattern that the grid, Save, Open and Draw work
' on, AppVars holds the picked curve and a list of temporary object ids, and selAlignment switches
' the begin/end boxes between station text and coordinates. Each begin or end point lives in its
' text box's Tag as a Point3d, written either by picking on the curve or by typing a station, and
' buttonDraw reads those Tags. Document switch and close events erase temporary objects and drop
' references before another drawing becomes current, and the handlers are removed when the form
' closes.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices

Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Public Class formMLine
    ''' <summary>
    ''' Shared so other code can reach the picked CurveEntity and the ExternalCollection of
    ''' temporary object ids. CleanUpDoc erases the ids in that list, while SoftReset sets the list
    ''' to Nothing, after which CleanUpDoc skips it.
    ''' </summary>
    Public Shared AppVars As classApplication
    ''' <summary>
    ''' Caption plus the executing assembly's version, kept so New, Save and Open can rebuild the
    ''' title with or without a pattern name.
    ''' </summary>
    Private defaultFormText As String = Nothing
    ''' <summary>
    ''' The pattern being edited. The grid is bound to a sorted copy of its SubLines, so changes to
    ''' SubLines only appear after BindDataGrid runs again.
    ''' </summary>
    Public Shared MLine As classMLine = Nothing
    ''' <summary>
    ''' When set, the begin and end boxes hold stations in 00+00.00 form, and TextChanged turns
    ''' typed stations back into points on this alignment. When Nothing, the boxes hold coordinates.
    ''' </summary>
    Public Shared selAlignment As Alignment = Nothing
    ''' <summary>
    ''' Filled from the combo box at draw time, so it is "None" when the first choice is selected.
    ''' It is cleared on close and on every SoftReset.
    ''' </summary>
    Public Shared assAlignment As String = Nothing

#Region "Events Controls"
    Private Sub formMLine_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' The version is appended once here, and later title changes start from this stored
            ' text so the version is never repeated.
            defaultFormText = $"{Me.Text} - {System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString}"
            Me.Text = defaultFormText
            MLine = New classMLine("MLine")
            AppVars = New classApplication
            AppVars.ExternalCollection = New List(Of ObjectId)
            FillAssociatedAlignmentDropDownList()
            ' These three handlers are removed in RemoveHandlers with the same method addresses.
            ' Without that, the document manager would keep calling into a closed form.
            AddHandler AcadApp.DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
            AddHandler AcadApp.DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed
            AddHandler AcadApp.DocumentManager.DocumentActivated, AddressOf MonitorDoc_DocumentActivated
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error loading multi-line tool.")
        End Try
    End Sub

    Private Sub Doc_CommandCancelled(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
        CleanUpDoc()
    End Sub

    Private Sub formMLine_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            MLineTool.Commands.IsWindowRunning = False
            selAlignment = Nothing
            assAlignment = Nothing
            ' Temporary objects are erased before the handlers go, so the drawing is left without
            ' leftovers from this window.
            CleanUpDoc()
            RemoveHandlers()
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error closing the multi-line tool.")
        End Try
    End Sub

    Private Sub buttonSelectEntity_Click(sender As Object, e As EventArgs) Handles buttonSelectEntity.Click
        Try
            ' Hidden so the user can pick in the drawing; the Finally block shows it again on
            ' every path, including errors.
            Me.Hide()
            ' Erases the previous temporary curves and removes the old highlight before a new
            ' pick, so selections don't pile up in the drawing.
            CleanUpDoc()
            ' Tags are cleared as well as Text so Draw can't reuse points from the previous
            ' entity. Clearing Text fires TextChanged, but empty text has no "+" so that handler
            ' leaves Tag alone.
            TextBoxBeginPoint.Text = Nothing
            TextBoxBeginPoint.Tag = Nothing
            TextBoxEndPoint.Text = Nothing
            TextBoxEndPoint.Tag = Nothing
            Dim name As String = MLine.SelectEntity
            labelSelectedEntity.Text = name
            CheckBoxEraseEntity.Enabled = True

            If Not selAlignment Is Nothing Then
                ' Station format example: a starting station of 1234.5 shows as "12+34.50", and 50
                ' shows as "00+50.00".
                TextBoxBeginPoint.Text = $"{selAlignment.StartingStation.ToString("00+00.00")}"
                TextBoxBeginPoint.Tag = selAlignment.StartPoint
                TextBoxEndPoint.Text = $"{selAlignment.EndingStation.ToString("00+00.00")}"
                TextBoxEndPoint.Tag = selAlignment.EndPoint
            Else
                ' Without an alignment, the curve's own ends are used and shown as coordinates to
                ' two decimals at most; for example, X 12.3456 shows as "12.35" and 7 shows as
                ' "7".
                If Not AppVars.CurveEntity Is Nothing Then
                    Dim start As Point3d = AppVars.CurveEntity.StartPoint
                    Dim [end] As Point3d = AppVars.CurveEntity.EndPoint
                    Dim xStart As String = start.X.ToString("0.##")
                    Dim yStart As String = start.Y.ToString("0.##")
                    Dim zStart As String = start.Z.ToString("0.##")
                    Dim labelStart As String = $"({xStart}, {yStart}, {zStart})"
                    TextBoxBeginPoint.Text = labelStart
                    TextBoxBeginPoint.Tag = start
                    Dim xEnd As String = [end].X.ToString("0.##")
                    Dim yEnd As String = [end].Y.ToString("0.##")
                    Dim zEnd As String = [end].Z.ToString("0.##")
                    Dim labelEnd As String = $"({xEnd}, {yEnd}, {zEnd})"
                    TextBoxEndPoint.Text = labelEnd
                    TextBoxEndPoint.Tag = [end]
                End If
            End If
        Catch eX As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show("Error Selecting Entity: " & eX.Message)
        Catch ex As Exception
            MessageBox.Show("Error Selecting Entity: " & ex.Message)
        Finally
            Me.Show()
        End Try
    End Sub

    Private Sub FillAssociatedAlignmentDropDownList() Handles buttonRefreshAlignments.Click
        Try
            ' DataSource is set to Nothing first because Items can't be cleared while the box is
            ' bound to a list.
            comboBoxAssociateAlignment.DataSource = Nothing
            comboBoxAssociateAlignment.Items.Clear()
            ' GetListOfAlignmentNames returns Nothing on any failure, which leaves the box empty.
            comboBoxAssociateAlignment.DataSource = GetListOfAlignmentNames()
            ' Restores the current alignment by a case-insensitive name match. With no match, the
            ' first item chosen by the binding stays selected.
            If Not selAlignment Is Nothing Then
                For Each item As String In comboBoxAssociateAlignment.Items
                    If String.Equals(item, selAlignment.Name, StringComparison.CurrentCultureIgnoreCase) Then
                        comboBoxAssociateAlignment.SelectedItem = item
                    End If
                Next
            Else
                ' Index 0 is the "None" entry that GetListOfAlignmentNames always puts first.
                If comboBoxAssociateAlignment.Items.Count > 0 Then
                    comboBoxAssociateAlignment.SelectedIndex = 0
                End If
            End If
        Catch eX As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show("Could not load alignment names", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("Could not load alignment names", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub buttonAdd_Click(sender As Object, e As EventArgs) Handles buttonAdd.Click
        Try
            Dim subline As New formSubLine()
            subline.ShowDialog()
            ' The grid is rebuilt only when the dialog returns OK; a cancelled dialog leaves the
            ' grid as it was.
            If subline.DialogResult = DialogResult.OK Then
                BindDataGrid()
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error adding subline to multi-line pattern.")
        End Try
    End Sub

    Private Sub buttonRemove_Click(sender As Object, e As EventArgs) Handles buttonRemove.Click
        Try
            ' SelectedRows(0) throws when no whole row is selected. DataGridView1_Click selects
            ' the clicked cell's row, so a click before Remove normally fills it.
            Dim row As classSubLine = DataGridView1.SelectedRows(0).DataBoundItem
            MLine.SubLines.Remove(row)
            BindDataGrid()
        Catch eX As Autodesk.AutoCAD.Runtime.Exception
            System.Windows.MessageBox.Show("Error removine subline from multi-line pattern.")
        Catch ex As Exception
            MessageBox.Show("Could not load alignment names", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub buttonNew_Click(sender As Object, e As EventArgs) Handles buttonNew.Click
        Try
            MLine = Nothing
            ' Replaces the whole pattern, and the title drops any pattern name suffix.
            MLine = New classMLine("MLine")
            Me.Text = defaultFormText
            BindDataGrid()
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error creating a new multi-line.")
        End Try
    End Sub

    Private Sub buttonSave_Click(sender As Object, e As EventArgs) Handles buttonSave.Click
        Try
            MLine.Save()

            ' Save can leave the name empty, and in that case the title keeps whatever it showed
            ' before.
            If MLine.Name <> String.Empty Then
                Me.Text = defaultFormText & " - " & MLine.Name
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error saving the multi-line pattern.")
        End Try
    End Sub

    Private Sub buttonOpen_Click(sender As Object, e As EventArgs) Handles buttonOpen.Click
        Try
            MLine.Open()
            ' Open replaces the SubLines, so the grid must be rebound to show them.
            BindDataGrid()

            If MLine.Name <> String.Empty Then
                Me.Text = defaultFormText & " - " & MLine.Name
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error opening multi-line pattern.", "Error with Pattern", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub buttonDraw_Click(sender As Object, e As EventArgs) Handles buttonDraw.Click

        Try
            Me.Hide()
            ' With a list of strings as DataSource, SelectedValue is the selected string itself.
            assAlignment = comboBoxAssociateAlignment.SelectedValue
            ' Tag holds the Point3d set by selection or by TextChanged. It is Nothing when no
            ' point has been chosen, or when the typed station could not be read.
            If AppVars.CurveEntity IsNot Nothing AndAlso (TextBoxBeginPoint.Tag Is Nothing OrElse TextBoxEndPoint.Tag Is Nothing) Then
                System.Windows.MessageBox.Show("The begin or end station could not be read.", "Error Drawing Pattern", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                Exit Sub
            End If
            ' The Tags are Objects holding Point3d values from picking or from a typed station,
            ' and are passed on as they are.
            MLine.ActualStartingPoint = TextBoxBeginPoint.Tag
            MLine.ActualEndingPoint = TextBoxEndPoint.Tag
            Dim offset As Double = 0.0
            ' Only a positive number is used. For example, "2.5" gives 2.5, while "0" or "-3" give
            ' 0. Text that isn't a number makes Double.Parse throw, and the general catch reports
            ' it.
            If TextBoxOffset.Text <> String.Empty Then
                If Double.Parse(TextBoxOffset.Text) > 0 Then
                    offset = Double.Parse(TextBoxOffset.Text)
                End If
            End If

            MLine.Draw(offset)

            ' Erasing happens only after Draw returns without an exception. The label and checkbox
            ' are then reset, and the next entity selection enables the checkbox again.
            If CheckBoxEraseEntity.Checked Then
                MLine.EraseSelectedEntities()
                labelSelectedEntity.Text = Nothing
                CheckBoxEraseEntity.Checked = False
                CheckBoxEraseEntity.Enabled = False
            End If
        Catch eX As Autodesk.AutoCAD.Runtime.Exception
            System.Windows.MessageBox.Show("Error drawing multi-line: " & eX.Message, "Error Drawing Pattern", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error drawing multi-line: ", "Error Drawing Pattern", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        Finally
            Me.Show()
        End Try
    End Sub

#End Region

#Region "Utilities"
    Private Sub BindDataGrid()
        Try
            ' Widths are keyed by column index, which works because the columns below are always
            ' rebuilt in the same order.
            Dim columnWidthMap As New Dictionary(Of Integer, Double) ' Map of column index to width

            ' Step 1: Save the current column widths into the dictionary
            For Each column As DataGridViewColumn In DataGridView1.Columns
                columnWidthMap.Add(column.Index, column.Width)
            Next

            ' The data source is detached before Rows.Clear because rows of a bound grid can't be
            ' cleared directly.
            DataGridView1.DataSource = Nothing ' Set to Nothing to avoid any old data source
            DataGridView1.Rows.Clear()
            DataGridView1.Columns.Clear()
            DataGridView1.Update()
            ' Turned off so only the six columns added below appear, not one per property of the
            ' sublines.
            DataGridView1.AutoGenerateColumns = False
            DataGridView1.AutoSize = False
            ' Sorted by offset, so offsets 5, -2 and 0 show as rows -2, 0 and 5 whatever their
            ' order in SubLines.
            DataGridView1.DataSource = (From x In MLine.SubLines Order By x.Offset Select x).ToList()
            ' Name
            Dim nameCol As New DataGridViewTextBoxColumn
            nameCol.HeaderText = "Name"
            nameCol.DataPropertyName = "Name"
            DataGridView1.Columns.Add(nameCol)
            ' ID
            Dim idCol As New DataGridViewTextBoxColumn
            idCol.HeaderText = "PayItem Id"
            idCol.DataPropertyName = "PayItemId"
            DataGridView1.Columns.Add(idCol)
            ' PayItem Description / Category
            Dim payItemDescCol As New DataGridViewTextBoxColumn
            payItemDescCol.HeaderText = "Description"
            payItemDescCol.DataPropertyName = "PayItemDescription"
            DataGridView1.Columns.Add(payItemDescCol)
            ' Layer
            Dim layerCol As New DataGridViewTextBoxColumn
            layerCol.HeaderText = "Layer"
            layerCol.DataPropertyName = "Layer"
            DataGridView1.Columns.Add(layerCol)
            ' Offset
            Dim offsetCol As New DataGridViewTextBoxColumn
            offsetCol.HeaderText = "Offset"
            offsetCol.DataPropertyName = "Offset"
            DataGridView1.Columns.Add(offsetCol)
            ' PayItem Object
            Dim pIObjCol As New DataGridViewTextBoxColumn
            ' The hidden column keeps the PayItem property bound without showing it.
            pIObjCol.DataPropertyName = "PayItem"
            pIObjCol.Visible = False
            DataGridView1.Columns.Add(pIObjCol)

            ' Re-apply the saved column widths
            For Each column As DataGridViewColumn In DataGridView1.Columns
                ' On the first call the map is empty, so the columns keep their default widths.
                If columnWidthMap.ContainsKey(column.Index) Then
                    column.Width = columnWidthMap(column.Index)
                End If
            Next

            ' Refresh the DataGridView
            Dim currencyManager1 As CurrencyManager = CType(Me.BindingContext(DataGridView1.DataSource), CurrencyManager)
            currencyManager1.Refresh()
        Catch eX As Autodesk.AutoCAD.Runtime.Exception
            System.Windows.MessageBox.Show("Error loading multi-line.")
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error loading multi-line.")
        End Try
    End Sub

    Private Sub DataGridView1_Click(sender As Object, e As EventArgs) Handles DataGridView1.Click
        Try
            If DataGridView1.Rows.Count > 0 Then
                ' Turns a cell click into a full row selection, which Remove and DoubleClick rely
                ' on through SelectedRows(0).
                Dim row As DataGridViewRow = DataGridView1.Rows(DataGridView1.SelectedCells(0).RowIndex)
                row.Selected = True
            End If
        Catch eX As Autodesk.AutoCAD.Runtime.Exception
            System.Windows.MessageBox.Show("Error selecting subline.")
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error selecting subline.")
        End Try
    End Sub

    Private Sub DataGridView1_DoubleClick(sender As Object, e As EventArgs) Handles DataGridView1.DoubleClick
        Try
            If DataGridView1.Rows.Count > 0 Then
                Dim row As DataGridViewRow = DataGridView1.Rows(DataGridView1.SelectedCells(0).RowIndex)
                row.Selected = True
                Dim sline As classSubLine = DataGridView1.SelectedRows(0).DataBoundItem
                Dim subline As New formSubLine(sline)
                ' The same row is edited in a dialog and the grid is rebuilt only on OK, so any
                ' new offset is re-sorted then.
                If subline.ShowDialog() = DialogResult.OK Then
                    BindDataGrid()
                End If
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show("Error editing subline.")
        End Try
    End Sub

    ''' <summary>
    ''' Returns "None" followed by every alignment name in the active Civil document, for example
    ''' "None", "Main", "Ramp A". The transaction only opens objects for reading.
    ''' </summary>
    Public Shared Function GetListOfAlignmentNames() As List(Of String)
        Try
            Dim doc As DocumentCollection = AcadApp.DocumentManager
            Dim db As Database = doc.MdiActiveDocument.Database
            Dim civilDoc As CivilDocument = CivilApplication.ActiveDocument

            ' Create the list of alignment names
            Dim listOfAlignments As New List(Of String)

            ' Add the empty choice
            listOfAlignments.Add("None")

            ' Start a transaction
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim alignmentIds As ObjectIdCollection = civilDoc.GetAlignmentIds()

                ' Loop through each Id and get its name
                For Each id As ObjectId In alignmentIds
                    Dim alignment As Alignment = tr.GetObject(id, OpenMode.ForRead)
                    Dim alignmentName As String = alignment.Name
                    listOfAlignments.Add(alignmentName)
                Next
            End Using

            Return listOfAlignments

        Catch
            ' Any exception gives Nothing instead of a list; callers must handle that.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Matches names case-insensitively and returns the first match, or Nothing when no alignment
    ''' has that name. A Nothing name throws inside the loop, which ends in the catch with a
    ''' message.
    ''' </summary>
    Public Shared Function GetAlignmentByName(ByVal name As String) As Alignment
        Dim db As Database = AcadApp.DocumentManager.MdiActiveDocument.Database
        Dim alignment As Alignment = Nothing

        Try
            ' Start a transaction
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim civilDoc As CivilDocument = CivilApplication.ActiveDocument
                Dim alignmentIds As ObjectIdCollection = civilDoc.GetAlignmentIds()

                ' Loop through each Id and get its name
                For Each id As ObjectId In alignmentIds
                    Dim currLign As Alignment = tr.GetObject(id, OpenMode.ForRead)

                    If name.ToLower() = currLign.Name.ToLower Then
                        alignment = currLign
                        Exit For
                    End If
                Next

                ' Commit the transaction
                tr.Commit()
            End Using

            Return alignment
        Catch
            MessageBox.Show("Error get alignment name.")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clean up the document by deleting the curve entity
    ''' </summary>
    Private Sub CleanUpDoc()
        Try
            If Not AppVars.ExternalCollection Is Nothing Then
                If AppVars.ExternalCollection.Count > 0 Then
                    Dim doc As Document = AcadApp.DocumentManager.MdiActiveDocument
                    Dim db As Database = doc.Database

                    ' The document is locked because this runs from form and document events, not
                    ' from inside a command.
                    Using lock As DocumentLock = doc.LockDocument
                        Using tr As Transaction = doc.TransactionManager.StartTransaction
                            For Each el As ObjectId In AppVars.ExternalCollection
                                ' Each id is opened for read and then upgraded to erase it. The
                                ' cast to Curve means an id for any other kind of object throws;
                                ' Commit is then never reached, so nothing in the batch is erased,
                                ' and the list is not cleared.
                                Dim obj As DBObject = tr.GetObject(el, OpenMode.ForRead)
                                Dim curve As Curve = obj
                                curve.UpgradeOpen()
                                curve.Erase()
                                curve.Dispose()
                            Next
                            tr.Commit()
                        End Using
                    End Using
                End If

                ' Cleared even when it was already empty, so erased ids are never tried twice.
                AppVars.ExternalCollection.Clear()
            End If
            ' Runs even when ExternalCollection is Nothing, so the highlight is removed after a
            ' SoftReset as well.
            UnHighlightElement()
        Catch eX As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show("Error trying to clean up document: " & eX.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Unhighlight the curve entity
    ''' </summary>
    Private Sub UnHighlightElement()
        If Not AppVars.CurveEntity Is Nothing Then
            ' The entity is unhighlighted and disposed, then the reference is set to Nothing so
            ' later checks see that no curve is picked.
            AppVars.CurveEntity.Unhighlight()
            AppVars.CurveEntity.Dispose()
            AppVars.CurveEntity = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Drops references without erasing anything. Callers that must remove temporary objects call
    ''' CleanUpDoc first, because after this ExternalCollection is Nothing and CleanUpDoc skips it.
    ''' </summary>
    Private Sub SoftReset()
        selAlignment = Nothing
        assAlignment = Nothing
        AppVars.CurveEntity = Nothing
        AppVars.ExternalCollection = Nothing
        labelSelectedEntity.Text = ""
        FillAssociatedAlignmentDropDownList()
    End Sub

    Private Sub MonitorDoc_DocumentToBeDeactivated(sender As Object, e As DocumentCollectionEventArgs)
        ' Order matters: cleaning up first erases the temporary objects, while SoftReset first
        ' would drop their ids and leave them in the drawing.
        CleanUpDoc()
        SoftReset()
    End Sub

    Private Sub MonitorDoc_DocumentToBeDestroyed(sender As Object, e As DocumentCollectionEventArgs)
        CleanUpDoc()
        SoftReset()
    End Sub

    Private Sub MonitorDoc_DocumentActivated(sender As Object, e As DocumentCollectionEventArgs)
        ' Only resets, since the previous drawing was cleaned on deactivation, and refills the
        ' alignment list from the drawing now active.
        SoftReset()
    End Sub

    ''' <summary>
    ''' Remove the event handlers for the document events
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler AcadApp.DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
        RemoveHandler AcadApp.DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed
        RemoveHandler AcadApp.DocumentManager.DocumentActivated, AddressOf MonitorDoc_DocumentActivated
    End Sub

    ''' <summary>
    ''' Shared by both pick buttons; the clicked button's name decides whether the begin or the end
    ''' box is filled.
    ''' </summary>
    Private Sub ButtonSelectStationRange_Click(sender As Object, e As EventArgs) Handles ButtonSelectBeginPoint.Click, ButtonSelectEndPoint.Click
        Dim acadDoc As Document = AcadApp.DocumentManager.MdiActiveDocument
        Dim acadEditor As Editor = acadDoc.Editor
        Dim db As Database = acadDoc.Database
        ' A new monitor each click; the Finally block removes the handler on this same instance.
        Dim stationPointMonitor = New eventPointMonitor()

        Try
            Me.Hide()
            Dim button As Button = TryCast(sender, Button)

            Using docLock As DocumentLock = acadDoc.LockDocument
                Using trans As Autodesk.AutoCAD.DatabaseServices.Transaction = db.TransactionManager.StartTransaction
                    ' With no curve picked, nothing is prompted and both Tags stay unchanged.
                    If Not AppVars.CurveEntity Is Nothing Then
                        ' Subscribe to PointMonitor event
                        ' This event is raised when a user enters a location specification to AutoCAD
                        AddHandler acadEditor.PointMonitor, AddressOf stationPointMonitor.SelectPointOnCurve_PointMonitor

                        ' The Editor.GetPoint method raises the PointMonitor event as the user mouse moves over
                        ' the geometry in the document. Selected point coordinates can be obtained using this method
                        ' Request for the input from user
                        Dim getPointOptions As New PromptPointOptions("")
                        getPointOptions.Message = vbCrLf & "Select a point: "

                        ' Get the result for the user input
                        Dim getPointResult As PromptPointResult = acadEditor.GetPoint(getPointOptions)
                        ' Projects the picked point onto the curve without extending it, so a
                        ' click beyond an end snaps to that end.
                        Dim selPoint As Point3d = AppVars.CurveEntity.GetClosestPointTo(getPointResult.Value, False)
                        ' Fire off a message.
                        acadEditor.WriteMessage(vbCrLf)

                        ' Cancel was selected
                        If getPointResult.Status <> PromptStatus.OK Then
                            Exit Sub
                        End If

                        ' "ButtonSelectEndPoint" doesn't contain "begin", so the end button falls
                        ' to the Else branch.
                        If button.Name.ToLower.Contains("begin") Then
                            If Not selAlignment Is Nothing Then
                                ' Station equals distance along the alignment plus its starting
                                ' station. For example, a start of 1000 and distance 250.5 give
                                ' 1250.5, shown as "12+50.50". Tag is set after Text because
                                ' setting Text fires TextChanged, which stores a point from the
                                ' rounded station; assigning afterwards keeps the exact picked
                                ' point.
                                TextBoxBeginPoint.Text = $"{(selAlignment.GetDistAtPoint(selPoint) + selAlignment.StartingStation).ToString("00+00.00")}"
                                TextBoxBeginPoint.Tag = selPoint
                            Else
                                ' The command line gets full precision while the box shows at most
                                ' two decimals; the exact point is kept in Tag.
                                acadEditor.WriteMessage($"{vbCrLf}Selected Point: ({ selPoint.X}, { selPoint.Y}, { selPoint.Z}){vbCrLf}")
                                TextBoxBeginPoint.Text = $"({selPoint.X.ToString("0.##")}, {selPoint.Y.ToString("0.##")}, {selPoint.Z.ToString("0.##")})"
                                TextBoxBeginPoint.Tag = selPoint
                            End If
                        Else
                            If Not selAlignment Is Nothing Then
                                TextBoxEndPoint.Text = $"{(selAlignment.GetDistAtPoint(selPoint) + selAlignment.StartingStation).ToString("00+00.00")}"
                                TextBoxEndPoint.Tag = selPoint
                            Else
                                acadEditor.WriteMessage($"{vbCrLf}Selected Point: ({ selPoint.X}, { selPoint.Y}, { selPoint.Z}){vbCrLf}")
                                TextBoxEndPoint.Text = $"({selPoint.X.ToString("0.##")}, {selPoint.Y.ToString("0.##")}, {selPoint.Z.ToString("0.##")})"
                                TextBoxEndPoint.Tag = selPoint
                            End If
                        End If
                    End If

                    ' Queues a redraw before commit so display changes made during the pick show
                    ' up.
                    trans.TransactionManager.QueueForGraphicsFlush()
                    trans.Commit()
                End Using
            End Using
        Catch eX As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime and Civil exceptions are caught here; other exceptions
            ' propagate after Finally has restored the form.
            MessageBox.Show("Could not select begin point: " & eX.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch eX As Autodesk.Civil.CivilException
            MessageBox.Show("Could not select begin point: " & eX.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Remove event handler
            RemoveHandler acadEditor.PointMonitor, AddressOf stationPointMonitor.SelectPointOnCurve_PointMonitor
            Me.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Failures here, including a missing selAlignment or text that won't parse as a number, clear
    ''' Tag, so Draw does not use the previous point.
    ''' </summary>
    Private Sub TextBoxBeginPoint_TextChanged(sender As Object, e As EventArgs) Handles TextBoxBeginPoint.TextChanged, TextBoxEndPoint.TextChanged
        Try
            ' The same handler serves both boxes; the sender's name decides which Tag is updated.
            Dim tb As TextBox = TryCast(sender, TextBox)
            If tb.Name.ToLower.Contains("begin") Then
                ' Only text with "+" is taken as a station. Coordinate text from picking has none,
                ' so its Tag is left alone.
                If TextBoxBeginPoint.Text.Contains("+") Then
                    ' Removes the "+" and converts implicitly, so "12+50.50" becomes 1250.5. With
                    ' a starting station of 1000, the distance along the alignment is 250.5.
                    Dim sta As Double = TextBoxBeginPoint.Text.Replace("+", "")
                    Dim dtp As Double = sta - selAlignment.StartingStation
                    Dim pnt As Point3d = selAlignment.GetPointAtDist(dtp)
                    TextBoxBeginPoint.Tag = pnt
                End If
            Else
                If TextBoxEndPoint.Text.Contains("+") Then
                    Dim sta As Double = TextBoxEndPoint.Text.Replace("+", "")
                    Dim dtp As Double = sta - selAlignment.StartingStation
                    Dim pnt As Point3d = selAlignment.GetPointAtDist(dtp)
                    TextBoxEndPoint.Tag = pnt
                End If
            End If
        Catch
            CType(sender, TextBox).Tag = Nothing
        End Try
    End Sub

#End Region

    Private Sub TextBoxOffset_Leave(sender As Object, e As EventArgs) Handles TextBoxOffset.Leave
        Try
            ' The box then holds whatever the converter returns, and buttonDraw parses that. On
            ' failure the typed text stays and a message is shown.
            TextBoxOffset.Text = classUtiles.ConvertFeetAndInchesToDecimalFeet(TextBoxOffset.Text)
        Catch
            MessageBox.Show("Could not convert feet and inches to decimal feet.", "Error")
        End Try
    End Sub
End Class

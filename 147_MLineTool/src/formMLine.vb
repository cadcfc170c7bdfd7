' Runs a Civil 3D / AutoCAD window for building a pattern of offset sublines and drawing it along
' a picked curve or alignment between a begin and an end point. The user first selects an entity,
' then picks or types the two points, edits sublines in the grid, and finally draws; the begin and
' end text boxes carry the chosen Point3d values in their Tag, and Draw copies them into the
' pattern. Shared fields hold the current pattern, the selected alignment, the associated
' alignment name and AppVars, whose CurveEntity and ExternalCollection are the state that cleanup
' works on. CleanUpDoc erases every id in ExternalCollection and unhighlights the curve; it runs
' on closing, on new selections and before a document switch, after which SoftReset clears the
' selection state. Document events are subscribed in Load and unsubscribed on closing.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Civil.DataShortcuts
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

Public Class formMLine

    ''' <summary>
    ''' Shared application state: CurveEntity is the picked curve used for point projection and
    ''' highlighting, and ExternalCollection lists curve ids that CleanUpDoc erases from the
    ''' drawing.
    ''' </summary>
    Public Shared AppVars As classApplication
    Public Shared MLine As classMLine = Nothing
    ''' <summary>
    ''' This class only ever clears this field; after MLine.SelectEntity it decides whether begin
    ''' and end show stations or raw coordinates.
    ''' </summary>
    Public Shared selAlignment As Alignment = Nothing
    ''' <summary>
    ''' Filled from the combo box's SelectedValue when drawing, so it can hold the "None" entry as
    ''' well as a real alignment name.
    ''' </summary>
    Public Shared assAlignment As String = Nothing

    ''' <summary>
    ''' Caption with the assembly version appended; New restores it, and Save and Open append the
    ''' pattern name to it.
    ''' </summary>
    Private defaultFormText As String = Nothing

    ''' <summary>
    ''' ExternalCollection must be a list before any cleanup runs, and the alignment list is read
    ''' from the active document. An exception skips the remaining steps, including the event
    ''' subscriptions.
    ''' </summary>
    Private Sub formMLine_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            defaultFormText =
                String.Format("{0} - {1}",
                              Me.Text,
                              Reflection.Assembly.GetExecutingAssembly.GetName.Version().ToString())
            Me.Text = defaultFormText

            ' A fresh pattern each time the window loads, so sublines from an earlier session are
            ' not kept in this form.
            MLine = New classMLine("MLine")
            AppVars = New classApplication
            ' Starts empty, so the first CleanUpDoc finds nothing to erase.
            AppVars.ExternalCollection = New List(Of ObjectId)
            FillAssociatedAlignmentDropDownList()
            ' The same AddressOf delegates are removed in RemoveHandlers; deactivation and
            ' destruction clean the outgoing drawing and reset, while activation only resets.
            AddHandler Application.DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
            AddHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed
            AddHandler Application.DocumentManager.DocumentActivated, AddressOf MonitorDoc_DocumentActivated

        Catch ex As System.Exception
            Windows.MessageBox.Show("Error loading multi-line tool.")
        End Try
    End Sub

    ''' <summary>
    ''' Erases the temporary curves and clears the highlight when a command is cancelled.
    ''' </summary>
    Private Sub Doc_CommandCancelled(ByVal sender As Object, ByVal e As CommandEventArgs)
        CleanUpDoc()
    End Sub

    ''' <summary>
    ''' Cleanup runs before the handlers are removed, so the temporary curves are erased from the
    ''' still-active drawing.
    ''' </summary>
    Private Sub formMLine_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            MLineTool.Commands.IsWindowRunning = False
            selAlignment = Nothing
            assAlignment = Nothing
            CleanUpDoc()
            RemoveHandlers()
        Catch ex As System.Exception
            Windows.MessageBox.Show("Error closing the multi-line tool.")
        End Try
    End Sub

    ''' <summary>
    ''' The form is hidden while the user picks in the drawing and is shown again in Finally, even
    ''' when selection fails.
    ''' </summary>
    Private Sub buttonSelectEntity_Click(sender As Object, e As EventArgs) Handles buttonSelectEntity.Click
        Try
            Me.Hide()
            ' Erases temporary curves and drops the highlight from the previous selection before a
            ' new one is made.
            CleanUpDoc()
            ' Setting Text raises TextChanged, but an empty text has no "+", so the old Tag
            ' survives until the next line clears it.
            Me.TextBoxBeginPoint.Text = Nothing
            Me.TextBoxBeginPoint.Tag = Nothing
            Me.TextBoxEndPoint.Text = Nothing
            Me.TextBoxEndPoint.Tag = Nothing
            ' The returned text is shown as the selection label; the erase option is enabled only
            ' after a selection.
            Dim result As String = MLine.SelectEntity
            Me.labelSelectedEntity.Text = result
            Me.CheckBoxEraseEntity.Enabled = True
            ' Stations use the custom format "00+00.00", where "+" is a literal: 1250.5 gives
            ' "12+50.50" and 125.5 gives "01+25.50".
            If selAlignment IsNot Nothing Then
                Me.TextBoxBeginPoint.Text =
                    String.Format("{0}", (selAlignment.StartingStation).ToString("00+00.00"))
                ' The Tag is set after the Text, so the point that TextChanged derives from the
                ' station text is replaced by the exact start point.
                Me.TextBoxBeginPoint.Tag = selAlignment.StartPoint
                Me.TextBoxEndPoint.Text =
                    String.Format("{0}", (selAlignment.EndingStation).ToString("00+00.00"))
                Me.TextBoxEndPoint.Tag = selAlignment.EndPoint
            ElseIf AppVars.CurveEntity IsNot Nothing Then
                Dim beginPoint As Point3d = AppVars.CurveEntity.StartPoint()
                Dim endPoint As Point3d = AppVars.CurveEntity.EndPoint()
                Dim x1 As String = beginPoint.X.ToString("0.##")
                Dim y1 As String = beginPoint.Y.ToString("0.##")
                Dim z1 As String = beginPoint.Z.ToString("0.##")
                Dim beginPointText As String = String.Format("({0}, {1}, {2})", x1, y1, z1)
                Me.TextBoxBeginPoint.Text = beginPointText
                Me.TextBoxBeginPoint.Tag = beginPoint
                Dim x2 As String = endPoint.X.ToString("0.##")
                Dim y2 As String = endPoint.Y.ToString("0.##")
                Dim z2 As String = endPoint.Z.ToString("0.##")
                Dim endPointText As String = String.Format("({0}, {1}, {2})", x2, y2, z2)
                Me.TextBoxEndPoint.Text = endPointText
                Me.TextBoxEndPoint.Tag = endPoint
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Windows.Forms.MessageBox.Show("Error Selecting Entity: " & ex.Message)
        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("Error Selecting Entity: " & ex.Message)
        Finally
            Me.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Also handles the refresh button. The data source is cleared first because WinForms does not
    ''' allow Items to be changed while the combo box is bound.
    ''' </summary>
    Private Sub FillAssociatedAlignmentDropDownList() Handles buttonRefreshAlignments.Click
        Try
            Me.comboBoxAssociateAlignment.DataSource = Nothing
            Me.comboBoxAssociateAlignment.Items.Clear()
            ' The list always starts with "None" when it loads. On failure the helper returns
            ' Nothing and the combo box stays empty.
            Me.comboBoxAssociateAlignment.DataSource = GetListOfAlignmentNames()

            ' Names are matched ignoring case; if several match, the last one stays selected. With
            ' no alignment selected, index 0, the "None" entry, is chosen.
            If selAlignment IsNot Nothing Then
                For Each alignmentName As String In Me.comboBoxAssociateAlignment.Items
                    If String.Equals(alignmentName, selAlignment.Name, StringComparison.CurrentCultureIgnoreCase) Then
                        Me.comboBoxAssociateAlignment.SelectedItem = alignmentName
                    End If
                Next

            Else
                If Me.comboBoxAssociateAlignment.Items.Count > 0 Then
                    Me.comboBoxAssociateAlignment.SelectedIndex = 0
                End If
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Windows.Forms.MessageBox.Show("Could not load alignment names", "ERROR", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("Could not load alignment names", "ERROR", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the subline dialog modally; the grid is rebuilt only when it returns OK.
    ''' </summary>
    Private Sub buttonAdd_Click(sender As Object, e As EventArgs) Handles buttonAdd.Click
        Try
            Dim form As New formSubLine()
            form.ShowDialog()
            If form.DialogResult = Windows.Forms.DialogResult.OK Then BindDataGrid()
        Catch ex As System.Exception
            Windows.MessageBox.Show("Error adding subline to multi-line pattern.")
        End Try
    End Sub
    ''' <summary>
    ''' Removes the first selected row's bound subline from the pattern and rebuilds the grid,
    ''' because the grid is bound to a separate sorted list. With no row selected, SelectedRows(0)
    ''' throws and a message is shown.
    ''' </summary>
    Private Sub buttonRemove_Click(sender As Object, e As EventArgs) Handles buttonRemove.Click
        Try
            Dim subLine As classSubLine = Me.DataGridView1.SelectedRows(0).DataBoundItem
            MLine.SubLines.Remove(subLine)
            BindDataGrid()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Windows.MessageBox.Show("Error removine subline from multi-line pattern.")
        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("Could not load alignment names", "ERROR", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the whole pattern with an empty one, restores the plain caption and rebinds so the
    ''' grid shows no rows.
    ''' </summary>
    Private Sub buttonNew_Click(sender As Object, e As EventArgs) Handles buttonNew.Click
        Try
            MLine = Nothing
            MLine = New classMLine("MLine")
            Me.Text = defaultFormText
            BindDataGrid()
        Catch ex As System.Exception
            Windows.MessageBox.Show("Error creating a new multi-line.")
        End Try
    End Sub
    ''' <summary>
    ''' The caption gets the pattern name only when Save leaves a non-empty name.
    ''' </summary>
    Private Sub buttonSave_Click(sender As Object, e As EventArgs) Handles buttonSave.Click
        Try
            MLine.Save()
            If MLine.Name <> String.Empty Then Me.Text = defaultFormText & " - " & MLine.Name
        Catch ex As System.Exception
            Windows.MessageBox.Show("Error saving the multi-line pattern.")
        End Try
    End Sub
    ''' <summary>
    ''' Loads a pattern into the existing object, rebinds the grid and shows the loaded name in the
    ''' caption.
    ''' </summary>
    Private Sub buttonOpen_Click(sender As Object, e As EventArgs) Handles buttonOpen.Click
        Try
            MLine.Open()
            BindDataGrid()
            If MLine.Name <> String.Empty Then Me.Text = defaultFormText & " - " & MLine.Name
        Catch ex As System.Exception
            Windows.MessageBox.Show("Error opening multi-line pattern.", "Error with Pattern", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The form is hidden while drawing and shown again in Finally, which also runs after the early
    ''' Exit Sub below.
    ''' </summary>
    Private Sub buttonDraw_Click(sender As Object, e As EventArgs) Handles buttonDraw.Click
        Try
            Me.Hide()
            assAlignment = Me.comboBoxAssociateAlignment.SelectedValue
            ' The Tags carry the Point3d values set by the pick and select handlers. If nothing
            ' was selected, or a typed station could not be read, they are Nothing.
            If AppVars.CurveEntity IsNot Nothing AndAlso (Me.TextBoxBeginPoint.Tag Is Nothing OrElse Me.TextBoxEndPoint.Tag Is Nothing) Then
                Windows.MessageBox.Show("The begin or end station could not be read.", "Error Drawing Pattern", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
                Exit Sub
            End If
            ' Without a selected curve the Tags may be Nothing, and those values are passed on as
            ' they are.
            MLine.ActualStartingPoint = Me.TextBoxBeginPoint.Tag
            MLine.ActualEndingPoint = Me.TextBoxEndPoint.Tag
            ' Only a positive offset is used: "2.5" gives 2.5, while "0", "-1" or an empty box
            ' give 0. Text that is not a number throws, and the generic handler reports it.
            Dim adjustOffset As Double = 0.0
            If Me.TextBoxOffset.Text <> String.Empty Then
                If Double.Parse(Me.TextBoxOffset.Text) > 0.0 Then
                    adjustOffset = Double.Parse(Me.TextBoxOffset.Text)
                End If
            End If
            MLine.Draw(adjustOffset)
            ' After erasing, the label and check box are reset and disabled, so the option needs a
            ' new selection to return.
            If Me.CheckBoxEraseEntity.Checked Then
                MLine.EraseSelectedEntities()
                Me.labelSelectedEntity.Text = Nothing
                Me.CheckBoxEraseEntity.Checked = False
                Me.CheckBoxEraseEntity.Enabled = False
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Windows.MessageBox.Show("Error drawing multi-line: " & ex.Message, "Error Drawing Pattern", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        Catch ex As System.Exception
            Windows.MessageBox.Show("Error drawing multi-line: ", "Error Drawing Pattern", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        Finally
            Me.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch on each call and keeps column widths by index across the
    ''' rebuild.
    ''' </summary>
    Private Sub BindDataGrid()
        Try
            Dim dictColumnWidth As New Dictionary(Of Integer, Double)

            ' Widths are saved before the columns are cleared, because clearing discards them.
            For Each col As DataGridViewColumn In Me.DataGridView1.Columns
                dictColumnWidth.Add(col.Index, col.Width)
            Next

            'Make sure the datagridview is empty before setting the rows.
            Me.DataGridView1.DataSource = Nothing
            Me.DataGridView1.Rows.Clear()
            Me.DataGridView1.Columns.Clear()
            Me.DataGridView1.Update()

            'Don't auto-generate the columns. We have manual control
            Me.DataGridView1.AutoGenerateColumns = False
            Me.DataGridView1.AutoSize = False

            'First set the datasource
            Me.DataGridView1.DataSource = MLine.SubLines.OrderBy(Function(x) x.Offset).ToList
            ' Then, add the columns
            'The cells will be populated during the data binding

            Dim name As New DataGridViewTextBoxColumn()
            name.HeaderText = "Name"
            'The name of the property in the class to which this column is bound.
            name.DataPropertyName = "Name"
            Me.DataGridView1.Columns.Add(name)

            Dim payItem As New DataGridViewTextBoxColumn()
            payItem.HeaderText = "PayItem Id"
            'The name of the property in the class to which this column is bound.
            payItem.DataPropertyName = "PayItemId"
            Me.DataGridView1.Columns.Add(payItem)

            Dim payItemDesc As New DataGridViewTextBoxColumn()
            payItemDesc.HeaderText = "Description"
            'The name of the property in the class to which this column is bound.
            payItemDesc.DataPropertyName = "PayItemDescription"
            Me.DataGridView1.Columns.Add(payItemDesc)

            Dim layer As New DataGridViewTextBoxColumn()
            layer.HeaderText = "Layer"
            'The name of the property in the class to which this column is bound.
            layer.DataPropertyName = "Layer"
            Me.DataGridView1.Columns.Add(layer)

            Dim offset As New DataGridViewTextBoxColumn()
            offset.HeaderText = "Offset"
            'The name of the property in the class to which this column is bound.
            offset.DataPropertyName = "Offset"
            Me.DataGridView1.Columns.Add(offset)

            ' Hidden column bound to the PayItem object, so the value stays with the row without
            ' being shown.
            Dim payItemOBj As New DataGridViewTextBoxColumn()
            payItemOBj.DataPropertyName = "PayItem"
            payItemOBj.Visible = False
            Me.DataGridView1.Columns.Add(payItemOBj)

            ' Restores widths only for indices that existed before the rebuild; new columns keep
            ' their default width.
            For Each col As DataGridViewColumn In Me.DataGridView1.Columns
                If dictColumnWidth.ContainsKey(col.Index) Then
                    col.Width = dictColumnWidth(col.Index)
                End If
            Next

            ' Forces the binding manager to re-read the list, so the new columns show current
            ' values.
            CType(Me.BindingContext(Me.DataGridView1.DataSource), CurrencyManager).Refresh()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Windows.MessageBox.Show("Error loading multi-line.")
        Catch ex As System.Exception
            Windows.MessageBox.Show("Error loading multi-line.")
        End Try
    End Sub
    ''' <summary>
    ''' Turns the clicked cell into a full-row selection, because remove and edit read
    ''' SelectedRows(0).
    ''' </summary>
    Private Sub DataGridView1_Click(sender As Object, e As EventArgs) Handles DataGridView1.Click
        Try
            If DataGridView1.Rows.Count > 0 Then
                Me.DataGridView1.Rows(DataGridView1.SelectedCells(0).RowIndex).Selected = True
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Windows.MessageBox.Show("Error selecting subline.")
        Catch ex As System.Exception
            Windows.MessageBox.Show("Error selecting subline.")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the dialog on the row's bound subline; rebinding on OK re-sorts the grid if the offset
    ''' changed.
    ''' </summary>
    Private Sub DataGridView1_DoubleClick(sender As Object, e As EventArgs) Handles DataGridView1.DoubleClick
        Try
            If DataGridView1.Rows.Count > 0 Then
                DataGridView1.Rows(DataGridView1.SelectedCells(0).RowIndex).Selected = True
                Dim sub_line As classSubLine = Me.DataGridView1.SelectedRows(0).DataBoundItem
                Dim form As New formSubLine(sub_line)
                If (form.ShowDialog() = Windows.Forms.DialogResult.OK) Then BindDataGrid()
            End If
        Catch ex As System.Exception
            Windows.MessageBox.Show("Error editing subline.")
        End Try
    End Sub

    ''' <summary>
    ''' Returns "None" followed by the name of each alignment in the active Civil document, in
    ''' GetAlignmentIds order. The objects are only read, and the transaction ends without a commit.
    ''' Any failure returns Nothing instead of a list.
    ''' </summary>
    Public Shared Function GetListOfAlignmentNames() _
        As List(Of String)
        Try
            Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
            Dim doc As CivilDocument = CivilApplication.ActiveDocument
            Dim names As New List(Of String)
            names.Add("None")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                For Each id As ObjectId In doc.GetAlignmentIds()
                    Dim align As Alignment = tr.GetObject(id, OpenMode.ForRead)
                    Dim name As String = align.Name
                    names.Add(name)
                Next
            End Using
            Return names
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds the first alignment whose name matches ignoring case, or Nothing if none matches. On
    ''' failure, including a Nothing name, it shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function GetAlignmentByName(name As String) _
    As Alignment

        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database

        Dim al As Alignment = Nothing
        Try
            Using tr As Transaction =
                db.TransactionManager.StartTransaction()
                For Each id As ObjectId In CivilApplication.ActiveDocument.GetAlignmentIds()
                    Dim align As Alignment = tr.GetObject(id, OpenMode.ForRead)
                    If name.ToLower = align.Name.ToLower Then
                        al = align
                        Exit For
                    End If
                Next
                tr.Commit()
            End Using
            Return al
        Catch
            Windows.Forms.MessageBox.Show("Error get alignment name.")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Erases every curve in ExternalCollection, empties the list and unhighlights the selected
    ''' curve. The document is locked because this runs from form and document events rather than
    ''' inside a command.
    ''' </summary>
    Private Sub CleanUpDoc()
        Try
            If AppVars.ExternalCollection IsNot Nothing Then
                If AppVars.ExternalCollection.Count > 0 Then
                    Dim doc As Document = Application.DocumentManager.MdiActiveDocument
                    Dim db As Database = doc.Database

                    Using lock As DocumentLock = doc.LockDocument
                        Using tr As Transaction = doc.TransactionManager.StartTransaction()
                            For Each oid As ObjectId In AppVars.ExternalCollection
                                ' Opened for read and then upgraded to write just before erasing.
                                Dim crv As Curve = tr.GetObject(oid, OpenMode.ForRead)
                                crv.UpgradeOpen()
                                crv.Erase()
                                crv.Dispose()
                            Next
                            tr.Commit()
                        End Using
                    End Using
                End If
                ' Emptied even when it was already empty, so the same ids are never erased twice.
                ' When the list is Nothing, as after SoftReset, erasing is skipped but
                ' unhighlighting still runs.
                AppVars.ExternalCollection.Clear()
            End If
            UnHighlightElement()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, _
                                          "ERROR",
                                          Windows.Forms.MessageBoxButtons.OK,
                                          Windows.Forms.MessageBoxIcon.Error)
        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, _
                                          "ERROR",
                                          Windows.Forms.MessageBoxButtons.OK,
                                          Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' After this, CurveEntity is Nothing, so point picking does nothing and Draw skips its begin
    ''' and end check until a new entity is selected.
    ''' </summary>
    Private Sub UnHighlightElement()
        If AppVars.CurveEntity IsNot Nothing Then
            AppVars.CurveEntity.Unhighlight()
            AppVars.CurveEntity.Dispose()
            AppVars.CurveEntity = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sets ExternalCollection to Nothing, not to an empty list, so later cleanups skip erasing.
    ''' The dropdown is refilled from whichever document is active when this runs.
    ''' </summary>
    Private Sub SoftReset()
        selAlignment = Nothing
        assAlignment = Nothing
        AppVars.CurveEntity = Nothing
        AppVars.ExternalCollection = Nothing
        labelSelectedEntity.Text = ""
        FillAssociatedAlignmentDropDownList()
    End Sub

    ''' <summary>
    ''' Cleanup runs before the switch while the outgoing drawing is still MdiActiveDocument, so its
    ''' temporary curves are erased there.
    ''' </summary>
    Private Sub MonitorDoc_DocumentToBeDeactivated(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        CleanUpDoc()
        SoftReset()
    End Sub

    Private Sub MonitorDoc_DocumentToBeDestroyed(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        CleanUpDoc()
        SoftReset()
    End Sub

    ''' <summary>
    ''' Only resets the state; the new drawing has no temporary curves from this form to erase.
    ''' </summary>
    Private Sub MonitorDoc_DocumentActivated(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        SoftReset()
    End Sub

    ''' <summary>
    ''' Must use the same delegates that Load added, or the handlers stay attached after the window
    ''' closes.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler Application.DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
        RemoveHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed
        RemoveHandler Application.DocumentManager.DocumentActivated, AddressOf MonitorDoc_DocumentActivated
    End Sub

    ''' <summary>
    ''' Shared by both point buttons; the target box depends on whether the button name contains
    ''' "begin". The pick is projected onto the selected curve, and nothing is set when no curve is
    ''' selected.
    ''' </summary>
    Private Sub ButtonSelectStationRange_Click(sender As Object, e As EventArgs) Handles ButtonSelectBeginPoint.Click, ButtonSelectEndPoint.Click
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database
        Dim monitor As eventPointMonitor = New eventPointMonitor

        Try
            Me.Hide()
            Dim button As Button = TryCast(sender, Button)

            Using lock As DocumentLock = doc.LockDocument
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    If AppVars.CurveEntity IsNot Nothing Then
                        ' The point monitor is attached only for this prompt and is removed in
                        ' Finally on every path.
                        AddHandler ed.PointMonitor, AddressOf monitor.SelectPointOnCurve_PointMonitor
                        Dim ppo As New PromptPointOptions("")
                        ppo.Message = vbCrLf & "Select a point: "
                        Dim ppr As PromptPointResult = ed.GetPoint(ppo)
                        ' With extend set to False, the projected point stays within the curve
                        ' even if the pick lies beyond an end.
                        Dim myPointOnCurve As Point3d = AppVars.CurveEntity.GetClosestPointTo(ppr.Value, False)
                        ed.WriteMessage(vbCrLf)
                        ' A cancelled prompt leaves both boxes unchanged; Finally still removes
                        ' the monitor and shows the form.
                        If ppr.Status <> PromptStatus.OK Then Exit Sub
                        If button.Name.ToLower.Contains("begin") Then
                            If selAlignment IsNot Nothing Then
                                Me.TextBoxBeginPoint.Text =
                                    String.Format("{0}", (selAlignment.GetDistAtPoint(myPointOnCurve) + selAlignment.StartingStation).ToString("00+00.00"))
                                Me.TextBoxBeginPoint.Tag = myPointOnCurve
                            Else
                                ' Without an alignment the full-precision point goes to the
                                ' command line, and the box shows it rounded to two decimals.
                                ed.WriteMessage( _
                                    String.Format(vbCrLf & "Selected Point: ({0}, {1}, {2}){3}", _
                                    myPointOnCurve.X, myPointOnCurve.Y, myPointOnCurve.Z, vbCrLf))
                                Me.TextBoxBeginPoint.Text =
                                    String.Format("({0}, {1}, {2})",
                                    myPointOnCurve.X.ToString("0.##"), myPointOnCurve.Y.ToString("0.##"), myPointOnCurve.Z.ToString("0.##"))
                                Me.TextBoxBeginPoint.Tag = myPointOnCurve
                            End If
                        Else
                            If selAlignment IsNot Nothing Then
                                Me.TextBoxEndPoint.Text =
                                    String.Format("{0}", (selAlignment.GetDistAtPoint(myPointOnCurve) + selAlignment.StartingStation).ToString("00+00.00"))
                                Me.TextBoxEndPoint.Tag = myPointOnCurve
                            Else
                                ed.WriteMessage( _
                                    String.Format(vbCrLf & "Selected Point: ({0}, {1}, {2}){3}", _
                                    myPointOnCurve.X, myPointOnCurve.Y, myPointOnCurve.Z, vbCrLf))
                                Me.TextBoxEndPoint.Text =
                                    String.Format("({0}, {1}, {2})",
                                    myPointOnCurve.X.ToString("0.##"), myPointOnCurve.Y.ToString("0.##"), myPointOnCurve.Z.ToString("0.##"))
                                Me.TextBoxEndPoint.Tag = myPointOnCurve
                            End If
                        End If
                    End If
                    ' Queues a graphics flush for the drawing when the transaction is committed.
                    tr.TransactionManager.QueueForGraphicsFlush()
                    tr.Commit()
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Windows.Forms.MessageBox.Show("Could not select begin point: " & ex.Message, "ERROR", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Catch ex As Autodesk.Civil.CivilException
            Windows.Forms.MessageBox.Show("Could not select begin point: " & ex.Message, "ERROR", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            RemoveHandler ed.PointMonitor, AddressOf monitor.SelectPointOnCurve_PointMonitor
            Me.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Turns a typed station back into a point on the selected alignment. Text without "+", such as
    ''' coordinates, leaves the Tag unchanged.
    ''' </summary>
    Private Sub TextBoxBeginPoint_TextChanged(sender As Object, e As EventArgs) Handles TextBoxBeginPoint.TextChanged, TextBoxEndPoint.TextChanged
        Try
            Dim textbox As TextBox = TryCast(sender, TextBox)

            If textbox.Name.ToLower.Contains("begin") Then
                If TextBoxBeginPoint.Text.Contains("+") Then
                    ' Removing "+" reverses the station format: "12+50.5" becomes 1250.5, minus
                    ' StartingStation 1000 gives a distance of 250.5. With no selected alignment,
                    ' this throws and the Tag is cleared.
                    Dim dist As Double = CDbl(TextBoxBeginPoint.Text.Replace("+", "")) - selAlignment.StartingStation
                    Dim pt As Point3d = selAlignment.GetPointAtDist(dist)
                    TextBoxBeginPoint.Tag = pt
                End If
            Else
                ' The end box follows the same station-to-distance rule as the begin box.
                If TextBoxEndPoint.Text.Contains("+") Then
                    Dim dist As Double = CDbl(TextBoxEndPoint.Text.Replace("+", "")) - selAlignment.StartingStation
                    Dim pt As Point3d = selAlignment.GetPointAtDist(dist)
                    TextBoxEndPoint.Tag = pt
                End If
            End If
        Catch
            ' Any failure clears the Tag, which makes Draw stop with the "could not be read"
            ' message when a curve is selected.
            CType(sender, TextBox).Tag = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the offset as decimal feet when the box loses focus. On failure the text stays as
    ''' typed and Draw parses it later.
    ''' </summary>
    Private Sub TextBoxOffset_Leave(sender As Object, e As EventArgs) Handles TextBoxOffset.Leave
        Try
            TextBoxOffset.Text = classUtiles.ConvertFeetAndInchesToDecimalFeet(TextBoxOffset.Text)
        Catch
            Windows.Forms.MessageBox.Show("Could not convert feet and inches to decimal feet.", "Error")
        End Try
    End Sub
End Class

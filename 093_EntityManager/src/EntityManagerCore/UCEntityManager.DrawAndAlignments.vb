' Starts drawing commands (block insert, offset, multiline) and runs the alignment panel,
' including pay-item drag-and-drop between the list views. LoadAlignmentComboBoxes rebuilds the
' alignment combo box and a tree with one node per named alignment; getHatchAreas adds each
' alignment's tagged hatches beneath it, and getDefaultAlignment then picks the starting entry.
' Picking an entry other than the first stores it against the drawing name through
' setSavedAlignmentName, and getSavedAlignmentName reads it back on the next load. Clicking a tree
' node zooms to its object through DisplayObjectExtents. Option Compare Text makes every = and <>
' string comparison here case-insensitive, including alignment names and drawing names.
Option Compare Text

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports ZalroRa.Main
Imports System.Reflection
Imports AutocadException = Autodesk.AutoCAD.Runtime.Exception

Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Inserts the block named in the selected pay item's attributes, first copying it from a block
    ''' library when the drawing does not define it. When no block is named, the dialog-based insert
    ''' starts instead.
    ''' </summary>
    Shared Sub Draw_block()
        ' The flag is cleared as it is read, so exactly one call after it is set is skipped.
        If isDummyCommand Then
            isDummyCommand = False
            Exit Sub
        End If
        UnderEMXInfluence(False)
        ' TryCast gives Nothing when the tag is not an EntityAttributes, which sends control to
        ' the plain insert branch.
        Dim EA As EntityAttributes = TryCast(SelectedPayitem.Tag, EntityAttributes)
        If Not EA Is Nothing AndAlso Trim(EA.Block) <> "" Then
            If Not isBlockLocal(EA.Block) Then
                If Trim(EA.BlockLibrary) = "" Then
                    ed_WriteMessage("Block library not specified, looking for block """ & EA.Block & """ in ALL PELTELIN block libraries.")
                    ' The library found by the search is written back onto the same attributes
                    ' object held in the tag, so a later insert of this pay item skips the search.
                    EA.BlockLibrary = GetBlockLibrary(EA.Block)
                End If
                ' Checked again after the search: an empty result means no library holds the
                ' block, so the command stops with a message, a log entry and a beep.
                If Trim(EA.BlockLibrary) = "" Then
                    ed_WriteMessage("Error: Block """ & EA.Block & """ not found in PELTELIN block libraries.")
                    Log.Error("Block """ & EA.Block & """ not found in PELTELIN block libraries.")
                    Beep()
                    Exit Sub
                End If
                ed_WriteMessage("Retrieving block """ & EA.Block & """ from block library """ & EA.BlockLibrary & """.")
                If Not CopyBlockToLocal(EA.Block, EA.BlockLibrary) Then
                    ed_WriteMessage("Error: Block """ & EA.Block & """ not found in """ & EA.BlockLibrary & """ or failed to copy.")
                    Log.Error("Block """ & EA.Block & """ not found in """ & EA.BlockLibrary & """ or failed to copy.")
                    Beep()
                    Exit Sub
                End If
            End If
            ' The dash form runs the command-line insert, and the trailing line feed answers its
            ' block-name prompt, so the user goes straight to placing the block.
            SendDrawCommand("_-insert " & EA.Block & vbLf, AC.AcDbBlockReference.ToString)
        Else
            SendDrawCommand("_insert ", AC.AcDbBlockReference.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same one-shot dummy-command guard as Draw_block, then starts the offset command.
    ''' </summary>
    Shared Sub Draw_offset()
        If isDummyCommand Then
            isDummyCommand = False
            Exit Sub
        End If
        UnderEMXInfluence(False)
        SendDrawCommand("_offset ", AC.AcDbOffsetCommand.ToString)
    End Sub

    ''' <summary>
    ''' Uses the same one-shot dummy-command guard, then starts the multiline command.
    ''' </summary>
    Shared Sub Draw_mline()
        If isDummyCommand Then
            isDummyCommand = False
            Exit Sub
        End If
        UnderEMXInfluence(False)
        SendDrawCommand("_mline ", AC.AcDbMLine.ToString)
    End Sub

    ''' <summary>
    ''' Clears and refills both controls on every call. Every alignment entry goes into the combo
    ''' box. Only entries with a real name get a tree node under a root named after the drawing, and
    ''' those nodes carry the alignment's ObjectId in Tag for zooming.
    ''' </summary>
    Sub LoadAlignmentComboBoxes()
        Try
            Dim alignments As List(Of AlignmentData) = AlignmentUtilities.GetComboBoxAlignmentData()
            ComboBoxAlignmentSelection.Items.Clear()
            TreeViewAlignments.Nodes.Clear()
            Dim rootNode As TreeNode = TreeViewAlignments.Nodes.Add(doc.Name)
            For Each ad As AlignmentData In alignments
                ComboBoxAlignmentSelection.Items.Add(ad)
                If ad IsNot Nothing AndAlso ad.Name IsNot Nothing Then
                    If ad.Name.ToLower <> "<none>" AndAlso ad.Name.ToLower <> "" Then
                        Dim tn As TreeNode = rootNode.Nodes.Add(ad.Name)
                        If tn IsNot Nothing Then
                            tn.ImageIndex = 1
                            tn.SelectedImageIndex = 1
                            tn.Tag = ad.ObjectId
                            ' Called once per alignment, so the drawing's hatches are searched
                            ' again for each alignment node.
                            getHatchAreas(ad.Name, tn)
                        End If
                    End If
                End If
            Next
            rootNode.Expand()
            ' With DisplayMember set to Name, FindStringExact elsewhere matches against each
            ' item's Name.
            ComboBoxAlignmentSelection.DisplayMember = "Name"
            ' Setting the index raises SelectedIndexChanged, which saves the choice unless the
            ' index is 0.
            ComboBoxAlignmentSelection.SelectedIndex = getDefaultAlignment()
        Catch ex As AutocadException
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Finds every entity matching the hatch filter, reads the application's XData, and adds a
    ''' child node for each one whose stored alignment name matches. The node text is the ID prefix
    ''' plus the handle, with a formatted area when the entity reports a positive area.
    ''' </summary>
    Private Sub getHatchAreas(ByVal name As String, tn As TreeNode)
        Try
            Dim filter As New SelectionFilter(acTypValArraySelectionFilter_HATCH_and_ZalroRa)
            Dim res As PromptSelectionResult = ed.SelectAll(filter)
            ' A non-OK status, such as when nothing matches the filter, leaves the alignment node
            ' without children.
            If res.Status <> PromptStatus.OK Then Exit Sub
            Dim sset As SelectionSet = res.Value
            Using doc.LockDocument
                Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                    Try
                        ' for each object in selection, get the HatchAlignment
                        For Each id As ObjectId In sset.GetObjectIds
                            Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead, False)
                            Dim rb As ResultBuffer = ent.GetXDataForApplication("ZalroRa")
                            If rb IsNot Nothing Then
                                For Each TV As TypedValue In rb
                                    ' Attributes are parsed each time an application-name entry
                                    ' appears in the buffer, and one child node is added for each
                                    ' such entry that matches.
                                    If TV.TypeCode = DxfCode.ExtendedDataRegAppName Then
                                        Dim ea As EntityAttributes = New EntityAttributes(True).LoadAttributesFromXData(rb, "")
                                        If ea.AlignmentName = name Then
                                            ' Trimming the whole string means an empty prefix
                                            ' leaves just the handle with no leading space.
                                            Dim hatchName As String = Trim(Trim(LabelSettings.IDPrefix) & " " & ent.Handle.ToString)
                                            Dim area As Object = Nothing
                                            If HasProperty(ent, "Area", area) Then
                                                If Val(area.ToString) > 0 Then
                                                    Dim ar As Double = Val(area)
                                                    Dim units As String = ClassLabelSettings.Units(LabelSettings.Readout)
                                                    ' Only feet drawings with a square-yard readout are
                                                    ' converted, e.g. 900 / 9 = 100. Other feet readouts
                                                    ' keep the raw value with the readout's unit label.
                                                    ' Non-feet drawings always show the raw value
                                                    ' labelled in square meters.
                                                    If ClassLabelSettings.DrawingUnits = Settings.DrawingUnitType.Feet Then
                                                        If LabelSettings.Readout = AreaUnitType.SquareYard Then
                                                            ar /= 9
                                                        End If
                                                    Else
                                                        units = ClassLabelSettings.Units(AreaUnitType.SquareMeter)
                                                    End If
                                                    ' With Precision 2 the format is "F2", so 100 shows
                                                    ' as "100.00" inside the parentheses after the area
                                                    ' prefix.
                                                    hatchName = hatchName & " (" & Trim(LabelSettings.AreaPrefix) & " " & ar.ToString("F" & LabelSettings.Precision.ToString) & " " & Trim(units) & ")"
                                                End If
                                            End If
                                            ' Image index 2 marks hatch nodes, and Tag holds the
                                            ' hatch's ObjectId so selecting the node zooms to it.
                                            Dim tnSub As TreeNode = tn.Nodes.Add(hatchName)
                                            tnSub.ImageIndex = 2
                                            tnSub.SelectedImageIndex = 2
                                            tnSub.Tag = id
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Catch ex As AutocadException
                        Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    Catch ex As Exception
                        Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    End Try
                    ' Commit runs even after a caught error inside the loop, ending the read-only
                    ' transaction normally.
                    tr.Commit()
                End Using
            End Using
        Catch ex As AutocadException
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Function getDefaultAlignment() As Integer
        Dim c As Integer = ComboBoxAlignmentSelection.Items.Count
        If c <= 1 Then
            Return 0
        ElseIf c = 2 Then
            Return 1
        End If
        Dim savedAlignmentName As String = getSavedAlignmentName()
        If savedAlignmentName <> "" Then
            Dim selectionIndex As Integer = ComboBoxAlignmentSelection.FindStringExact(savedAlignmentName)
            If selectionIndex <> -1 Then
                Return selectionIndex
            End If
        End If
        For i As Integer = 0 To ComboBoxAlignmentSelection.Items.Count - 1
            ' Items(i).name is late-bound, so each item must expose a name member at run time. The
            ' scan starts at index 0, so the first item can match too.
            If InStr(ComboBoxAlignmentSelection.Items(i).name, "base", CompareMethod.Text) > 0 Or InStr(ComboBoxAlignmentSelection.Items(i).name, "bsl", CompareMethod.Text) > 0 Then
                Return i
            End If
        Next
        Return 1
    End Function

    ''' <summary>
    ''' The settings hold MAXSAVED numbered slots, each pairing a drawing name with an alignment
    ''' name. The first slot whose drawing matches the current document wins. Returns "" when none
    ''' matches or reading fails.
    ''' </summary>
    Private Function getSavedAlignmentName() As String
        Try
            For i As Integer = 1 To MAXSAVED
                If GetSetting(AppName, "Alignments", "Drawing" & i.ToString, "") = doc.Name Then
                    Return GetSetting(AppName, "Alignments", "Alignment" & i.ToString, "")
                End If
            Next
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Overwrites the slot already holding this drawing. Otherwise it writes the slot at Index and
    ''' advances Index, wrapping to 1 after MAXSAVED. The slots act as a ring, so the oldest
    ''' drawing's entry is replaced first. For example, with MAXSAVED 10 and Index 10, slot 10 is
    ''' written and Index becomes 1.
    ''' </summary>
    Private Sub setSavedAlignmentName(name)
        Try
            ' Index defaults to "1" when unset. A non-numeric stored value makes Convert throw,
            ' and nothing is saved.
            Dim SavedIndex As Integer = Convert.ToInt32(GetSetting(AppName, "Alignments", "Index", "1"))
            For i As Integer = 1 To MAXSAVED
                If GetSetting(AppName, "Alignments", "Drawing" & i.ToString, "") = doc.Name Then
                    SaveSetting(AppName, "Alignments", "Alignment" & i.ToString, name)
                    Exit Sub
                End If
            Next
            SaveSetting(AppName, "Alignments", "Drawing" & SavedIndex.ToString, doc.Name)
            SaveSetting(AppName, "Alignments", "Alignment" & SavedIndex.ToString, name)
            SavedIndex += 1
            If SavedIndex > MAXSAVED Then SavedIndex = 1
            SaveSetting(AppName, "Alignments", "Index", SavedIndex.ToString)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ComboBoxAlignmentSelection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxAlignmentSelection.SelectedIndexChanged
        Dim cb As ComboBox = sender
        ' Index 0 is never saved, so choosing the first entry keeps the drawing's earlier choice.
        If cb.SelectedIndex <> 0 Then
            setSavedAlignmentName(cb.GetItemText(cb.SelectedItem))
        End If
    End Sub

    ''' <summary>
    ''' A right click only selects the node under the cursor. A left click calls AfterSelect
    ''' directly, so clicking an already selected node still zooms, which a plain selection event
    ''' would not do for an unchanged selection.
    ''' </summary>
    Private Sub TreeViewAlignments_MouseClick(sender As Object, e As MouseEventArgs) Handles TreeViewAlignments.MouseClick
        If e.Button = MouseButtons.Right Then
            TreeViewAlignments.SelectedNode = TreeViewAlignments.GetNodeAt(e.X, e.Y)
        Else
            TreeViewAlignments_AfterSelect(sender, New TreeViewEventArgs(TreeViewAlignments.GetNodeAt(e.X, e.Y)))
        End If
    End Sub

    Private Sub TreeViewAlignments_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeViewAlignments.AfterSelect
        Try
            ' SelectedNode is read rather than e.Node, so the node passed from the mouse handler
            ' only triggers the call.
            Dim tn As TreeNode = TreeViewAlignments.SelectedNode
            If tn IsNot Nothing Then
                ' Alignment and hatch nodes carry an ObjectId in Tag; the root node carries none.
                If tn.Tag IsNot Nothing Then
                    DisplayObjectExtents(tn.Tag)
                End If
                ' Hatch labels never equal combo entries, so only alignment nodes change the combo
                ' selection, which then saves through SelectedIndexChanged.
                Dim selectionIndex As Integer = ComboBoxAlignmentSelection.FindStringExact(tn.Text)
                If selectionIndex <> -1 Then
                    ComboBoxAlignmentSelection.SelectedIndex = selectionIndex
                End If
            End If
        Catch ex As AutocadException
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick an alignment in the drawing. A name found at index 1 or later is
    ''' selected. A name that is missing or found at index 0 is added as a bare string and selected.
    ''' The returned alignment is disposed afterwards.
    ''' </summary>
    Private Sub ButtonSelectAlignment_Click(sender As Object, e As EventArgs) Handles ButtonSelectAlignment.Click
        Try
            Dim al As Autodesk.Civil.DatabaseServices.Alignment = AlignmentUtilities.SelectAlignment()
            If al IsNot Nothing Then
                Dim selectionIndex As Integer = ComboBoxAlignmentSelection.FindStringExact(al.Name)
                If selectionIndex > 0 Then
                    ComboBoxAlignmentSelection.SelectedIndex = selectionIndex
                Else
                    selectionIndex = ComboBoxAlignmentSelection.Items.Add(al.Name)
                    ComboBoxAlignmentSelection.SelectedIndex = selectionIndex
                End If
                al.Dispose()
            End If
        Catch ex As AutocadException
            MessageBox.Show("Error Message: " & ex.Message, "btnSelectExtentsAlignment_Click", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ButtonRefreshAlignments_Click(sender As Object, e As EventArgs) Handles ButtonRefreshAlignments.Click
        LoadAlignmentComboBoxes()
    End Sub

    ''' <summary>
    ''' Flushes pending graphics, reads the entity's geometric extents in a read-only transaction,
    ''' and zooms from those extents with ZoomFactor. Any error, such as an entity without valid
    ''' extents, is swallowed and no zoom happens.
    ''' </summary>
    Public Sub DisplayObjectExtents(ByVal id As ObjectId, Optional ByVal ZoomFactor As Double = 2.0)
        Try
            doc.TransactionManager.FlushGraphics()
            Dim l3d As Extents3d
            Dim center As Point3d
            Using lk As DocumentLock = doc.LockDocument
                Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                    Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                    l3d = ent.GeometricExtents
                    Dim LimitX1 As Double = (l3d.MaxPoint.X - l3d.MinPoint.X) / ZoomFactor + l3d.MinPoint.X
                    Dim LimitY1 As Double = (l3d.MaxPoint.Y - l3d.MinPoint.Y) / ZoomFactor + l3d.MinPoint.Y
                    Dim LimitZ1 As Double = (l3d.MaxPoint.Z - l3d.MinPoint.Z) / ZoomFactor + l3d.MinPoint.Z
                    center = New Point3d(LimitX1, LimitY1, LimitZ1)
                    tr.Commit()
                End Using
            End Using
            classZoom.Zoom(l3d.MinPoint, l3d.MaxPoint, New Point3d(), ZoomFactor)
        Catch ex As AutocadException
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The drag data is a comma-separated list of row indexes into lvPayitems, e.g. "3,7," gives
    ''' rows 3 and 7, with the trailing empty piece skipped. Each row's attributes are appended to
    ''' the current object only when one is set.
    ''' </summary>
    Private Sub ListViewProperties_DragDrop(sender As Object, e As DragEventArgs) Handles ListViewProperties.DragDrop
        Try
            If e.Data.GetDataPresent(DataFormats.Text) Then
                Dim rowIndexes As String() = Split(e.Data.GetData(DataFormats.Text).ToString, ",", , CompareMethod.Text)
                For Each rowIndex As String In rowIndexes
                    If rowIndex <> "" Then
                        Dim ea As EntityAttributes
                        ea = CType(lvPayitems.Items.Item(CInt(rowIndex)).Tag, EntityAttributes)
                        ' Comparing with Nothing tests against the default, null ObjectId.
                        If CurrentObjectID <> Nothing Then
                            AppendPayItemToObject(ea)
                        End If
                    End If
                Next
            End If
        Catch ex As AutocadException
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only text data gets the Copy effect. Other data keeps the None effect, so the drop is
    ''' refused and DragDrop does not run.
    ''' </summary>
    Private Sub ListViewProperties_DragEnter(sender As Object, e As DragEventArgs) Handles ListViewProperties.DragEnter
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' A left click on a row whose first column contains the pay-item column name, with a non-empty
    ''' value, opens that value for editing against the object held in the list's Tag.
    ''' </summary>
    Private Sub ListViewProperties_MouseClick(sender As Object, e As MouseEventArgs) Handles ListViewProperties.MouseClick
        Dim lv As ListView = sender
        If e.Button = MouseButtons.Left Then
            Try
                Dim li As ListViewItem = lv.GetItemAt(e.X, e.Y)
                ' InStr returns 0 when the text is not found, so any other row ends the handler.
                If InStr(li.SubItems(0).Text, PayitemCol.PayItem.ToString, CompareMethod.Text) < 1 Then Exit Sub
                Dim value As String = Trim(li.SubItems(1).Text)
                If value <> "" Then
                    EditEntity(ListViewProperties.Tag, value)
                End If
            Catch ex As AutocadException
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub SelectPayItemsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectPayItemsToolStripMenuItem.Click
        CopyEntityPayItems(CurrentObjectID)
    End Sub

    ''' <summary>
    ''' Rows are cloned, so the source list keeps its items. The key is the first column's text
    ''' followed by the second column's, e.g. "Item A" and "12" give "Item A12", and a row whose key
    ''' already exists is skipped. The message reports whether any duplicate was met.
    ''' </summary>
    Private Sub ListViewSelectedPayitems_DragDrop(sender As Object, e As DragEventArgs) Handles ListViewSelectedPayitems.DragDrop
        Try
            Dim Exists As Boolean = False
            If e.Data.GetDataPresent(DataFormats.Text) Then
                Dim s As String() = Split(e.Data.GetData(DataFormats.Text).ToString, ",", , CompareMethod.Text)
                For Each x As String In s
                    If x <> "" Then
                        Dim li As ListViewItem = CType(lvPayitems.Items.Item(CInt(x)).Clone, ListViewItem)
                        If Not ListViewSelectedPayitems.Items.ContainsKey(li.Text & li.SubItems.Item(1).Text) Then
                            li.Name = li.Text & li.SubItems.Item(1).Text
                            ' Turning off the item style is needed for the second column's own
                            ' back colour to show.
                            li.UseItemStyleForSubItems = False
                            li.BackColor = BackColorNormal
                            li.SubItems(1).BackColor = BackColorData
                            ListViewSelectedPayitems.Items.Add(li)
                        Else
                            Exists = True
                        End If
                    End If
                Next
                If Exists Then
                    ed_WriteMessage("Some pay item(s) already selected.")
                Else
                    ed_WriteMessage("Selected pay item(s) added to list.")
                End If
                ' Both selections are cleared and the tab switches, so the user sees the updated
                ' list.
                lvPayitems.SelectedItems.Clear()
                ListViewSelectedPayitems.SelectedItems.Clear()
                TabControl1.SelectedTab = TabPageSelected
            End If
        Catch ex As AutocadException
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same text-only filter as the properties list.
    ''' </summary>
    Private Sub ListViewSelectedPayitems_DragEnter(sender As Object, e As DragEventArgs) Handles ListViewSelectedPayitems.DragEnter
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

End Class
End Namespace

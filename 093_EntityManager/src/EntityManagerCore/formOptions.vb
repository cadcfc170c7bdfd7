' Lets the user change the add-in's options and prune the pay item category tree, then applies or
' discards the changes when the form closes. On load it mirrors the main pay item tree into a
' checkable copy, lists timestamped backup databases, and fills the settings grid and unit
' definitions list. The checkbox handlers write to My.Settings and to the main form's menu items
' as the user clicks, so the Original fields recorded at load are what Cancel uses to put the main
' form back. The OK and Cancel buttons only set SelectOption and close the form.
' formOptions_FormClosing then does the actual work: it restores a backup, or deletes unchecked
' and empty categories and saves and reloads the database, and then saves or reloads the settings.
Imports System.IO
Imports System.Reflection
Imports System.Configuration

Namespace EntityManagerCore
Public Class formOptions

    ''' <summary>
    ''' Menu states captured at load, before any checkbox handler can change them, so the Cancel
    ''' branch of FormClosing can restore the main form's menus.
    ''' </summary>
    Private ShowLayerWarningOriginal As Boolean
    Private ShowDrawingToolsOriginal As Boolean
    Private ShowObjectPropertiesOriginal As Boolean
    Private ShowToolstripsTooltipsOriginal As Boolean
    Private HideCategoriesOriginal As Boolean
    Private ShowCategoriesOriginal As Boolean
    Private HorizontalViewOriginal As Boolean
    ''' <summary>
    ''' Starts as Cancel so that closing the form any way other than the OK button discards the
    ''' changes.
    ''' </summary>
    Private SelectOption As SelOpt = SelOpt.Cancel
    ''' <summary>
    ''' Keeps ComboBoxRestoreFileList_SelectedIndexChanged from reading a file while the list is
    ''' still being bound; ListSavedPayitemsData clears it after binding.
    ''' </summary>
    Private Loading As Boolean = True
    Private snPayitems As TreeNode
    ''' <summary>
    ''' Filled by RemoveRecurseNodes and used by RemoveEmptyNodes: it holds the candidates for
    ''' removal, and only those still unchecked after the scan are removed.
    ''' </summary>
    Private TNodesToRemove As List(Of TreeNode)

    ''' <summary>
    ''' Records which button closed the form, for formOptions_FormClosing.
    ''' </summary>
    Private Enum SelOpt
        OK
        Cancel
    End Enum

    ''' <summary>
    ''' CategorySelectionSetup runs first, so the category and restore trees exist before the
    ''' checkboxes are set. Setting each checkbox raises its CheckedChanged handler, which writes
    ''' the same value back to My.Settings and the main form.
    ''' </summary>
    Private Sub formOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CategorySelectionSetup()
        ShowLayerWarningOriginal = frmMain.ToolStripMenuItemShowLayerWarning.Checked
        ShowDrawingToolsOriginal = frmMain.ToolStripMenuItemShowDrawingTools.Checked
        ShowToolstripsTooltipsOriginal = frmMain.ToolStripMenuItemShowToolstripsTooltips.Checked
        ShowObjectPropertiesOriginal = frmMain.ToolStripMenuItemShowObjectProperties.Checked
        HideCategoriesOriginal = frmMain.HideCategoriesToolStripMenuItem.Checked
        ShowCategoriesOriginal = frmMain.ShowCategoriesToolStripMenuItem.Checked
        HorizontalViewOriginal = frmMain.HorizontalViewToolStripMenuItem.Checked

        'set state of values to default without the need to save 
        My.Settings.ShowLayerWarning = ShowLayerWarningOriginal
        ' These four settings are forced to match the main form's current menu state, so the
        ' checkboxes show what is actually in effect, even when the user changed it from the menus
        ' without saving.
        My.Settings.ShowDrawingTools = ShowDrawingToolsOriginal
        My.Settings.ShowToolstripsTooltips = ShowToolstripsTooltipsOriginal
        My.Settings.ShowObjectProperties = ShowObjectPropertiesOriginal

        CheckBoxShowLayerWarning.Checked = My.Settings.ShowLayerWarning
        CheckBoxShowDrawingTools.Checked = My.Settings.ShowDrawingTools
        CheckBoxShowToolstripsTooltips.Checked = My.Settings.ShowToolstripsTooltips
        CheckBoxShowObjectProperties.Checked = My.Settings.ShowObjectProperties
        CheckBoxHidePayitemCategories.Checked = My.Settings.HidePayitemCategories
        CheckBoxSetViewsHorizontal.Checked = My.Settings.SetViewsHorizontal
        CheckBoxAutoLabeling.Checked = My.Settings.AutomaticLabeling
        CheckBoxEnableDebug.Checked = ShowDebugMenuItem

        LoadSettingsPropertyGrid()
        LoadUnitDefinitions()
    End Sub

    ''' <summary>
    ''' Builds TreeViewCurrent as a checkable copy of tvPayitems. Each copy's Tag holds the node it
    ''' mirrors, which RecurseNodesChecked uses to delete the real node. Each copy's Name is its
    ''' FullPath. The copies start checked, so "keep everything" is the default.
    ''' </summary>
    Private Sub CategorySelectionSetup()
        Dim nNode As TreeNode
        For Each tn As TreeNode In tvPayitems.Nodes
            nNode = TreeViewCurrent.Nodes.Add(tn.Text)
            nNode.Name = nNode.FullPath
            nNode.Tag = tn
            nNode.Checked = True
            RecurseNodes(tn, nNode)
        Next
        ' Nodes(0) requires tvPayitems to have at least one category.
        TreeViewCurrent.TopNode = TreeViewCurrent.Nodes(0)
        ListSavedPayitemsData()
    End Sub

    ''' <summary>
    ''' Depth-first copy of tn's children under nn, with the same Name, Tag and Checked rules as the
    ''' top level.
    ''' </summary>
    Private Sub RecurseNodes(ByVal tn As TreeNode, ByVal nn As TreeNode)
        Dim nNode As TreeNode
        For Each tn1 As TreeNode In tn.Nodes
            nNode = nn.Nodes.Add(tn1.Text)
            nNode.Name = nNode.FullPath
            nNode.Tag = tn1
            nNode.Checked = True

            RecurseNodes(tn1, nNode)
        Next
    End Sub

    ''' <summary>
    ''' Adds one ListView row per unit definition. The subitems must stay in the same order as the
    ''' list's columns: label, parameters, description, evaluation expression, measurement, then
    ''' type. If an exception occurs, it is logged and the rows already added remain.
    ''' </summary>
    Private Sub LoadUnitDefinitions()
        Try
            Dim item As ListViewItem
            For Each unit As UnitDefinitions.UnitDefinition In udefs.UnitsDefinitions

                item = New ListViewItem(unit.UnitName)
                item.SubItems.Add(unit.UnitLabel)
                item.SubItems.Add(unit.UnitParameters)
                item.SubItems.Add(unit.UnitDescription)
                item.SubItems.Add(unit.EvaluationExpression)
                item.SubItems.Add(unit.UnitMeasurement)
                item.SubItems.Add(unit.UnitType)

                ListViewUnitDefinitions.Items.Add(item)

            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the restore combo to the FileInfo objects in LocalAppData whose names end in "]
    ''' PayitemsDB.xml". That is the suffix SaveOriginalPayitemsData writes.
    ''' </summary>
    Private Sub ListSavedPayitemsData()
        Try
            Dim dbaseFileSearch As String = "*] PayitemsDB.xml"
            Dim AppDataFolder As String = LocalAppData
            Dim d As New IO.DirectoryInfo(AppDataFolder)

            ' Binding can change the selection, but Loading is still True here, so the
            ' SelectedIndexChanged handler ignores it.
            ComboBoxRestoreFileList.DataSource = d.GetFiles(dbaseFileSearch)

            Loading = False

            ' When there is more than one backup, selecting the last listed file raises
            ' SelectedIndexChanged with Loading now False, which fills TreeViewRestore for that
            ' file.
            If ComboBoxRestoreFileList.Items.Count > 1 Then
                ComboBoxRestoreFileList.SelectedItem = ComboBoxRestoreFileList.Items(ComboBoxRestoreFileList.Items.Count - 1)
            End If
        Catch ex As UnauthorizedAccessException
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows My.Settings in the property grid. Setting BrowsableAttributes to an attribute
    ''' collection that contains only UserScopedSettingAttribute limits the grid to user-scoped
    ''' settings, so application-scoped ones are not offered for editing.
    ''' </summary>
    Private Sub LoadSettingsPropertyGrid()

        PropertyGridSettings.SelectedObject = My.Settings
        Dim user As UserScopedSettingAttribute = New UserScopedSettingAttribute()
        Dim attributes As System.ComponentModel.AttributeCollection = New System.ComponentModel.AttributeCollection(user)
        PropertyGridSettings.BrowsableAttributes = attributes
    End Sub


    ''' <summary>
    ''' Rebuilds TreeViewRestore to preview the categories stored in the selected backup file. If
    ''' the file has no top-level categories, the Nodes(0) access raises an exception, which is
    ''' logged, and the tree is left empty.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxRestoreFileList.SelectedIndexChanged
        If Loading Then Exit Sub
        Try
            TreeViewRestore.Nodes.Clear()
            Dim file As IO.FileInfo = CType(ComboBoxRestoreFileList.SelectedItem, IO.FileInfo)

            Dim rcategories As PayitemCategory() = EntityManagerDatabase.Root.ReadCategories(file.FullName)
            Dim ncategory As TreeNode = New TreeNode

            For Each pdc As PayitemCategory In rcategories
                ncategory = TreeViewRestore.Nodes.Add(pdc.Title)
                RecurseCategories(pdc, ncategory)
            Next
            TreeViewRestore.TopNode = TreeViewRestore.Nodes(0)

        Catch ex As UnauthorizedAccessException
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Adds pi's subcategories under tn depth-first. A Nothing Categories array marks a leaf and
    ''' ends that branch.
    ''' </summary>
    Private Sub RecurseCategories(ByVal pi As PayitemCategory, ByVal tn As TreeNode)
        Try
            Dim ncategory As TreeNode
            If pi.Categories Is Nothing Then Exit Sub

            For Each pc As PayitemCategory In pi.Categories
                ncategory = tn.Nodes.Add(pc.Title)
                RecurseCategories(pc, ncategory)
            Next
        Catch ex As UnauthorizedAccessException
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Restoring a backup and pruning the current tree cannot both be chosen. Turning restore on
    ''' disables the pruning controls, clears the design-only option, and checks every top-level
    ''' node. Through TreeViewCurrent_AfterCheck, each of those checks cascades to all descendants,
    ''' so no pending deletion survives.
    ''' </summary>
    Private Sub CheckBoxRestorePrevious_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxRestorePrevious.CheckedChanged
        Dim state As Boolean = CType(sender, CheckBox).Checked
        TreeViewCurrent.Enabled = Not state
        LabelUncheckedCategories.Enabled = Not state
        If state Then
            ' Unchecking this box raises its handler, which also unchecks
            ' CheckBoxClearEmptyTreeNodes.
            CheckBoxClearNonQuantifyingItems.Checked = Not state
        End If
        CheckBoxClearNonQuantifyingItems.Enabled = Not state
        TreeViewRestore.Enabled = state
        ComboBoxRestoreFileList.Enabled = state
        If state Then
            For Each tn As TreeNode In TreeViewCurrent.Nodes
                tn.Checked = True
            Next
            TreeViewCurrent.CollapseAll()
        End If
    End Sub

    ''' <summary>
    ''' Writes the current pay item database to a file named from the current time with the format
    ''' "yyyy-MM-dd [hh mm ss t" followed by "M] PayitemsDB.xml". The "t" adds the first letter of
    ''' the AM/PM designator, so the name ends in AM or PM, and ListSavedPayitemsData's pattern
    ''' later finds the file for restoring.
    ''' </summary>
    Public Sub SaveOriginalPayitemsData()
        Try
            Dim file As String
            If Val(Now.ToString("hh")) < 12.0 Then
                file = System.IO.Path.Combine(LocalAppData, Now.ToString("yyyy-MM-dd [hh mm ss t") & "M] PayitemsDB.xml")
            Else
                file = System.IO.Path.Combine(LocalAppData, Now.ToString("yyyy-MM-dd [hh mm ss t") & "M] PayitemsDB.xml")
            End If
            SavePayitemDatabase(False, False, file)
        Catch ex As UnauthorizedAccessException
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling expansion of this category keeps its subcategories hidden, so the user cannot
    ''' uncheck them one by one. TreeViewCurrent_AfterCheck also forces the category itself to stay
    ''' checked.
    ''' </summary>
    Private Sub TreeViewCurrent_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles TreeViewCurrent.BeforeExpand
        If e.Node.Text = FDOTAECCategoryTitle Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Removing design-only items can leave categories empty, so choosing it also selects removal
    ''' of empty categories. The user can still uncheck that afterward.
    ''' </summary>
    Private Sub CheckBoxClearNonQuantifyingItems_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxClearNonQuantifyingItems.CheckedChanged
        Dim chk As CheckBox = CType(sender, CheckBox)
        CheckBoxClearEmptyTreeNodes.Checked = chk.Checked
    End Sub

    ''' <summary>
    ''' Applies or discards everything according to SelectOption. On OK, the pay item changes run
    ''' first in their own Try, so a failure there is reported and the settings are still saved in
    ''' the second Try.
    ''' </summary>
    Private Sub formOptions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Cursor = Cursors.WaitCursor
        Dim changes As Boolean
        Select Case SelectOption
            Case SelOpt.OK 'Ok changes
                ed_WriteMessage("Adjusting pay items...")
                ed_WriteMessage("Processing may take a minute or two...")
                frmMain.Refresh()
                Me.Enabled = False
                Me.Refresh()

                Try
                    ' The restore branch replaces the database with the chosen backup and skips
                    ' every pruning step.
                    If CheckBoxRestorePrevious.Checked Then
                        'restore payitem database and then load it.
                        Dim dbfile As FileInfo = CType(ComboBoxRestoreFileList.SelectedItem, FileInfo)
                        frmMain.OpenPayitemDatabaseLoad(dbfile.FullName, True)
                        ed_WriteMessage("Finished restoring pay items.")
                    Else
                        'delete items not checked.
                        tvPayitems.SuspendLayout()
                        lvPayitems.SuspendLayout()
                        changes = False
                        ' Deletes from tvPayitems each category whose copy in TreeViewCurrent is
                        ' unchecked. The returned flag decides whether the database is saved and
                        ' reloaded.
                        changes = RecurseNodesChecked(TreeViewCurrent.Nodes)
                        If changes Then ed_WriteMessage("Modifying pay item categories.")
                        tvPayitems.TopNode = tvPayitems.Nodes(0)
                        tvPayitems.Nodes(0).EnsureVisible()
                        tvPayitems.SelectedNode = tvPayitems.Nodes(0)
                        lvPayitems.ResumeLayout(False)
                        tvPayitems.ResumeLayout(False)

                        If CheckBoxClearNonQuantifyingItems.Checked Then
                            ed_WriteMessage("Removing design only items.")
                            frmMain.NodesNeedUpdating = New List(Of TreeNode)
                            tvPayitems.SuspendLayout()
                            lvPayitems.SuspendLayout()
                            For Each item As ListViewItem In lvPayitems.Items
                                Dim eAttributes As EntityAttributes = TryCast(item.Tag, EntityAttributes)
                                If eAttributes IsNot Nothing Then
                                    ' A pay item counts as non-quantifying when, with spaces
                                    ' removed, it is not numeric. For example, "0101 1" becomes
                                    ' "01011" and is kept, while "ABC" is deleted.
                                    If Not IsNumeric(eAttributes.PayItem.Replace(" ", "")) Then
                                        frmMain.DeleteListItem(item)
                                        changes = True
                                    End If
                                End If
                            Next
                            ' NodesNeedUpdating was reset before the loop and is passed to
                            ' UpdateTreeNodes after the deletions.
                            frmMain.UpdateTreeNodes(frmMain.NodesNeedUpdating)
                            tvPayitems.TopNode = tvPayitems.Nodes(0)
                            tvPayitems.Nodes(0).EnsureVisible()
                            tvPayitems.SelectedNode = tvPayitems.Nodes(0)
                            lvPayitems.ResumeLayout(False)
                            tvPayitems.ResumeLayout(False)
                        End If

                        'remove empty nodes and reload database.
                        If CheckBoxClearEmptyTreeNodes.Checked Then
                            tvPayitems.SuspendLayout()
                            changes = changes Or RemoveEmptyNodes()
                            tvPayitems.ResumeLayout(False)
                        End If

                        ' The database is saved and reloaded only if one of the three steps
                        ' reported a change, so an OK with nothing pruned leaves the database file
                        ' untouched.
                        If changes Then
                            SavePayitemDatabase(True, False, "")
                            frmMain.OpenPayitemDatabaseLoad(Proj.CustomDatabasePath, True)
                        End If
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ed_WriteMessage("Error. The reason is """ & ex.Message & """.")
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    ed_WriteMessage("Error. The reason is """ & ex.Message & """.")
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try

                Try
                    ShowDebugMenuItem = CheckBoxEnableDebug.Checked
                    My.Settings.ShowLayerWarning = CheckBoxShowLayerWarning.Checked
                    My.Settings.ShowDrawingTools = CheckBoxShowDrawingTools.Checked
                    My.Settings.ShowToolstripsTooltips = CheckBoxShowToolstripsTooltips.Checked
                    My.Settings.ShowObjectProperties = CheckBoxShowObjectProperties.Checked
                    My.Settings.HidePayitemCategories = CheckBoxHidePayitemCategories.Checked
                    My.Settings.SetViewsHorizontal = CheckBoxSetViewsHorizontal.Checked
                    My.Settings.AutomaticLabeling = CheckBoxAutoLabeling.Checked

                    'update tool strips and tree view.
                    frmMain.ToolStripMenuItemShowDrawingTools.Checked = My.Settings.ShowDrawingTools

                    frmMain.ToolStripMenuItemShowLayerWarning.Checked = My.Settings.ShowLayerWarning

                    frmMain.ToolStripMenuItemShowToolstripsTooltips.Checked = My.Settings.ShowToolstripsTooltips
                    frmMain.ToolStripMenuItemShowObjectProperties.Checked = My.Settings.ShowObjectProperties

                    ' The options become persistent only here. Until this Save, the live handler
                    ' writes can still be discarded by the Cancel branch's Reload.
                    My.Settings.Save()
                    If CheckBoxHidePayitemCategories.Checked Then
                        ' Reuses the main form's own category button handler, passing the matching
                        ' menu item as sender, so the hide or show logic is not duplicated here.
                        frmMain.ToolStripMenuItemsCategories_ButtonClick(frmMain.HideCategoriesToolStripMenuItem, e)

                    Else
                        frmMain.ToolStripMenuItemsCategories_ButtonClick(frmMain.ShowCategoriesToolStripMenuItem, e)

                    End If

                    If CheckBoxSetViewsHorizontal.Checked Then
                        frmMain.HorizontalViewToolStripMenuItem.Checked = True
                        frmMain.SplitContainerMainPayitemCategoriesAndListView.Orientation = Orientation.Horizontal
                    Else
                        frmMain.HorizontalViewToolStripMenuItem.Checked = False
                        frmMain.SplitContainerMainPayitemCategoriesAndListView.Orientation = Orientation.Vertical
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try


                ed_WriteMessage("Finished modifying options.")
            Case SelOpt.Cancel 'Cancel Changes
                ' Reload replaces the in-memory settings with the last saved values, undoing the
                ' writes made by the checkbox handlers while the form was open.
                My.Settings.Reload() 'reload old.
                frmMain.ToolStripMenuItemShowLayerWarning.Checked = ShowLayerWarningOriginal

                frmMain.ToolStripMenuItemShowDrawingTools.Checked = ShowDrawingToolsOriginal
                ' The drawing tools checkbox handler shows or hides ToolStripDraw immediately, so
                ' its visibility is restored here along with the menu check.
                frmMain.ToolStripDraw.Visible = ShowDrawingToolsOriginal

                frmMain.ToolStripMenuItemShowToolstripsTooltips.Checked = ShowToolstripsTooltipsOriginal

                frmMain.ToolStripMenuItemShowObjectProperties.Checked = ShowObjectPropertiesOriginal
                frmMain.HideCategoriesToolStripMenuItem.Checked = HideCategoriesOriginal
                frmMain.ShowCategoriesToolStripMenuItem.Checked = ShowCategoriesOriginal
                frmMain.HorizontalViewToolStripMenuItem.Checked = HorizontalViewOriginal

                ed_WriteMessage("Options changes cancelled.")


        End Select
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Removes categories from the main pay item tree that hold no pay items and have no descendant
    ''' that does. The Checked property is used as a "keep" marker: RemoveRecurseNodes unchecks
    ''' every node, then checks each node that has items, along with its ancestors. For example,
    ''' with category A (no items) containing B (two items) and C (empty), C is removed but A stays
    ''' checked because of B, and the function returns True.
    ''' </summary>
    Private Function RemoveEmptyNodes() As Boolean

        Dim changes As Boolean = False
        TNodesToRemove = New List(Of TreeNode)

        For Each tn As TreeNode In frmMain.TreeViewPayitems.Nodes
            ' This category and every top-level node after it are left out of the scan, so none of
            ' them can be removed here.
            If tn.Text = FDOTAECCategoryTitle Then Exit For
            RemoveRecurseNodes(tn)
        Next

        For Each tn As TreeNode In TNodesToRemove
            If Not tn.Checked Then
                tn.Remove()
                changes = True
            End If
        Next

        Return changes
    End Function

    ''' <summary>
    ''' Post-order visit: children are processed before their parent, so a child with items can mark
    ''' its ancestors checked before the parent's own test. A node whose Tag is not a non-empty
    ''' Collection becomes a candidate for removal, and RemoveEmptyNodes removes it only if it ends
    ''' the scan unchecked.
    ''' </summary>
    Private Sub RemoveRecurseNodes(ByVal tn As TreeNode)
        tn.Checked = False
        For Each tn1 As TreeNode In tn.Nodes
            RemoveRecurseNodes(tn1)
        Next

        If tn.Tag Is Nothing OrElse Not TypeOf tn.Tag Is Collection OrElse (CType(tn.Tag, Collection).Count) = 0 Then
            TNodesToRemove.Add(tn)
        Else
            tn.Checked = True
            CheckParent(tn)
        End If

        Return
    End Sub

    ''' <summary>
    ''' Depth-first over the copy tree, so descendants are handled before their ancestors. For each
    ''' unchecked copy, it empties the item Collection of the real node in the copy's Tag, then
    ''' removes that real node from tvPayitems.
    ''' </summary>
    Private Function RecurseNodesChecked(ByVal tnodes As TreeNodeCollection) As Boolean
        Static changes As Boolean = False
        For Each tn1 As TreeNode In tnodes
            changes = RecurseNodesChecked(tn1.Nodes)
            If Not tn1.Checked Then
                Dim TPNode As TreeNode = CType(tn1.Tag, TreeNode)
                Try
                    If TPNode.Tag IsNot Nothing Then
                        Dim ePITems As Collection = CType(TPNode.Tag, Collection)
                        ' VB Collection indexes start at 1, and removing from the last index down
                        ' keeps every remaining index valid during the loop. If the Tag is not a
                        ' Collection, the cast throws, the error is logged, and the node is still
                        ' removed.
                        For i As Integer = ePITems.Count To 1 Step -1
                            ePITems.Remove(i)
                        Next
                    End If
                Catch ex As System.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
                TPNode.Remove()
                changes = True
            End If
        Next
        Return changes
    End Function

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        SelectOption = SelOpt.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' A timestamped backup is written only when at least one category is unchecked, which is the
    ''' case where pruning will delete something. It is written before the form closes, so the
    ''' deletion can be undone later through the restore option.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        If AnyUncheckedNodes(TreeViewCurrent.Nodes) Then SaveOriginalPayitemsData()
        SelectOption = SelOpt.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Depth-first search that returns True at the first unchecked node at any depth. Nothing or an
    ''' empty collection gives False.
    ''' </summary>
    Private Function AnyUncheckedNodes(ByVal nodes As Object) As Boolean

        'Assumes Nodes is a TreeNodeCollection, 
        'which contains the Nodes of a TreeView 

        If nodes IsNot Nothing Then  'Prevents parameter not specified exceptions

            Dim node As TreeNode

            For Each node In CType(nodes, TreeNodeCollection)
                If Not node.Checked Then Return True
                If AnyUncheckedNodes(node.Nodes) Then Return True
            Next

        End If

        Return False

    End Function
    ''' <summary>
    ''' Copies cNode's checked state to every descendant.
    ''' </summary>
    Private Sub CheckNodes(ByVal cNode As TreeNode)
        Dim childnode As TreeNode
        For Each childnode In cNode.Nodes
            childnode.Checked = cNode.Checked
            CheckNodes(childnode)
        Next childnode
    End Sub
    ''' <summary>
    ''' When cNode is checked, walks up and checks every ancestor. When it is unchecked, nothing
    ''' changes, and the loop still climbs to the root.
    ''' </summary>
    Private Sub CheckParent(ByVal cNode As TreeNode)
        Do Until cNode.Parent Is Nothing
            If cNode.Checked Then
                cNode.Parent.Checked = True
            End If
            cNode = cNode.Parent
        Loop
    End Sub
    ''' <summary>
    ''' At each level, the parent stays checked only if at least one of its children is checked. For
    ''' example, unchecking the last checked child unchecks its parent, and the same test then
    ''' repeats one level higher.
    ''' </summary>
    Private Sub UnCheckParent(ByVal cNode As TreeNode)
        Do Until cNode.Parent Is Nothing
            For Each cnode0 As TreeNode In cNode.Parent.Nodes
                cNode.Parent.Checked = False
                If cnode0.Checked Then
                    cNode.Parent.Checked = True
                    Exit For
                End If
            Next cnode0
            cNode = cNode.Parent
        Loop
    End Sub

    ''' <summary>
    ''' The static FirstVisit flag makes the check changes made below, which raise AfterCheck again,
    ''' return at once, so only the user's own click drives the cascade. The order matters:
    ''' descendants take the node's state first, then ancestors are checked if needed, then
    ''' ancestors with no checked child are unchecked.
    ''' </summary>
    Private Sub TreeViewCurrent_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeViewCurrent.AfterCheck
        Static FirstVisit As Boolean = True
        Dim RootNode As TreeNode = TreeViewCurrent.Nodes(0)
        Dim cNode As TreeNode = e.Node
        'check root node to check all nodes.
        If FirstVisit Then
            FirstVisit = False
            If cNode Is RootNode Then
                CheckNodes(RootNode)
            Else
                If cNode.Text = FDOTAECCategoryTitle Then
                    ' Unchecking this category is refused with a message and immediately reversed,
                    ' so it and, through CheckNodes, all of its subcategories stay checked.
                    If Not cNode.Checked Then MsgBox("Sorry, you cannot turn off " & FDOTAECCategoryTitle & " Categories.")
                    cNode.Checked = True
                    CheckNodes(cNode)
                Else
                    CheckNodes(cNode)
                End If

            End If
            CheckParent(cNode)
            UnCheckParent(cNode)
            FirstVisit = True
        End If
    End Sub


    Private Sub CheckBoxAutoLabeling_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAutoLabeling.CheckedChanged
        My.Settings.AutomaticLabeling = CheckBoxAutoLabeling.Checked
    End Sub

    Private Sub CheckBoxShowLayerWarning_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxShowLayerWarning.CheckedChanged
        My.Settings.ShowLayerWarning = CheckBoxShowLayerWarning.Checked
    End Sub

    Private Sub CheckBoxShowDrawingTools_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxShowDrawingTools.CheckedChanged
        ' Shows or hides the drawing toolbar immediately. The Cancel branch of
        ' formOptions_FormClosing restores it from ShowDrawingToolsOriginal.
        frmMain.ToolStripDraw.Visible = CheckBoxShowDrawingTools.Checked
        My.Settings.ShowDrawingTools = CheckBoxShowDrawingTools.Checked
    End Sub

    Private Sub CheckBoxShowToolstripsTooltips_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxShowToolstripsTooltips.CheckedChanged
        My.Settings.ShowToolstripsTooltips = CheckBoxShowToolstripsTooltips.Checked
    End Sub

    Private Sub CheckBoxShowObjectProperties_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxShowObjectProperties.CheckedChanged
        My.Settings.ShowObjectProperties = CheckBoxShowObjectProperties.Checked
    End Sub

    ''' <summary>
    ''' Keeps the main form's hide and show menu items mutually exclusive while the box changes. The
    ''' category view itself changes only on OK.
    ''' </summary>
    Private Sub CheckBoxHidePayitemCategories_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxHidePayitemCategories.CheckedChanged
        My.Settings.HidePayitemCategories = CheckBoxHidePayitemCategories.Checked
        frmMain.HideCategoriesToolStripMenuItem.Checked = CheckBoxHidePayitemCategories.Checked
        frmMain.ShowCategoriesToolStripMenuItem.Checked = Not (CheckBoxHidePayitemCategories.Checked)
    End Sub

    Private Sub CheckBoxSetViewsHorizontal_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxSetViewsHorizontal.CheckedChanged
        My.Settings.SetViewsHorizontal = CheckBoxSetViewsHorizontal.Checked
        frmMain.HorizontalViewToolStripMenuItem.Checked = CheckBoxSetViewsHorizontal.Checked
    End Sub

    Private Sub CheckBoxConvertDatabase_CheckedChanged(sender As Object, e As EventArgs)
        Dim state As Boolean = CType(sender, CheckBox).Checked
        TreeViewCurrent.Enabled = Not state
        TreeViewCurrent.Enabled = Not state
        If state Then
            CheckBoxRestorePrevious.Checked = False


            For Each tn As TreeNode In TreeViewCurrent.Nodes
                tn.Checked = True
            Next
            TreeViewCurrent.CollapseAll()
        End If

        CheckBoxRestorePrevious.Enabled = Not state
    End Sub

    ''' <summary>
    ''' Syncs the checkboxes to edits made in the property grid. Each assignment raises that
    ''' checkbox's CheckedChanged handler, which writes the same value back to My.Settings and the
    ''' main form.
    ''' </summary>
    Private Sub PropertyGridSettings_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PropertyGridSettings.PropertyValueChanged
        Try
            CheckBoxShowLayerWarning.Checked = My.Settings.ShowLayerWarning
            CheckBoxShowDrawingTools.Checked = My.Settings.ShowDrawingTools
            CheckBoxShowToolstripsTooltips.Checked = My.Settings.ShowToolstripsTooltips
            CheckBoxShowObjectProperties.Checked = My.Settings.ShowObjectProperties
            CheckBoxHidePayitemCategories.Checked = My.Settings.HidePayitemCategories
            CheckBoxSetViewsHorizontal.Checked = My.Settings.SetViewsHorizontal
            CheckBoxAutoLabeling.Checked = My.Settings.AutomaticLabeling

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Current scope is " & MethodBase.GetCurrentMethod.Name)
            Log.Error("Exception: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Current scope is " & MethodBase.GetCurrentMethod.Name)
            Log.Error("Exception: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a note for the selected tab: the settings tabs warn that they change the same values,
    ''' and the unit tab names the source of the definitions. The grid is refreshed when its tab
    ''' opens, so edits made through the checkboxes appear there.
    ''' </summary>
    Private Sub TabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl.SelectedIndexChanged

        If TabControl.SelectedTab Is TabPageApplicationSettings Then
            Label1.Text = "Note: Changes here are reflected in User Settings tab."
            Label1.Visible = True
            PropertyGridSettings.Refresh()
        ElseIf TabControl.SelectedTab Is TabPageUserSettings Then
            Label1.Text = "Note: Changes here are reflected in Applications Settings tab."
            Label1.Visible = True

        ElseIf TabControl.SelectedTab Is TabPageUnitDefinitions Then
            ' A blank or whitespace-only UnitDefinitionFile means the embedded definitions are in
            ' use.
            If Trim(UnitDefinitionFile) = "" Then
                Label1.Text = "Unit definitions are an embedded resource. Use configuration variable UnitDefinitionFile to specify alternative."
            Else
                Label1.Text = "Unit definitions read from " & UnitDefinitionFile & "."
            End If

            Label1.Visible = True

        Else
            Label1.Visible = False
        End If
    End Sub

    Private Sub ListViewBOEData_ColumnClick(sender As Object, e As ColumnClickEventArgs)

        Dim ln As ListView = CType(sender, ListView)

        If ln.Sorting = SortOrder.Ascending Then
            ln.Sorting = SortOrder.Descending
        Else
            ln.Sorting = SortOrder.Ascending
        End If

        ln.ListViewItemSorter = New ListViewItemComparer(e.Column, ln)

        ln.Sort()

        ln.ListViewItemSorter = Nothing

    End Sub

End Class
End Namespace

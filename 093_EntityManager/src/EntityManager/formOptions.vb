' Options dialog that lets the user change display settings, prune pay item categories, or restore
' a saved pay item database, and applies or reverts all of it when the form closes. Load first
' snapshots the main form's menu check states, then builds TreeViewCurrent as a checkable copy of
' tvPayitems, lists the timestamped backups in LocalAppData, and fills the settings grid and the
' unit list. The CheckedChanged handlers write My.Settings and some main form menus live as boxes
' are toggled. ButtonOK or ButtonCancel only records SelectOption and closes. FormClosing does the
' real work: it prunes, clears or restores pay items and saves settings on OK, and reloads
' settings and puts the snapshots back otherwise.
Imports System.Xml
Namespace EntityManager
Public Class formOptions
    ''' <summary>
    ''' Main form menu states captured in Load, put back by the Cancel branch of FormClosing after
    ''' live edits have changed them.
    ''' </summary>
    Dim ShowLayerWarningOriginal As Boolean
    Dim ShowDrawingToolsOriginal As Boolean
    Dim ShowObjectPropertiesOriginal As Boolean
    Dim ShowToolstripsTooltipsOriginal As Boolean
    Dim HideCategoriesOriginal As Boolean
    Dim ShowCategoriesOriginal As Boolean
    Dim HorizontalViewOriginal As Boolean
    ''' <summary>
    ''' Records which button closed the form so FormClosing knows whether to apply or revert.
    ''' </summary>
    Private Enum SelOpt
        OK
        Cancel
    End Enum

    ''' <summary>
    ''' Defaults to Cancel, so closing by any route other than ButtonOK (the window close box, for
    ''' example) reverts changes.
    ''' </summary>
    Dim SelectOption As SelOpt = SelOpt.Cancel

    ''' <summary>
    ''' Stays True until the backup file list is bound, so the selection changes raised by binding
    ''' do not start a restore tree read.
    ''' </summary>
    Dim Loading As Boolean = True

    Dim snPayitems As TreeNode

    Private Sub formOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The tree copy and backup list are built before the settings are touched, so a failure
        ' there does not leave settings half synced.
        CategorySelectionSetup()

        ' These snapshots must be taken before any checkbox is set below, because those
        ' assignments can fire handlers that change the same menus.
        ShowLayerWarningOriginal = frmMain.ToolStripMenuItemShowLayerWarning.Checked
        ShowDrawingToolsOriginal = frmMain.ToolStripMenuItemShowDrawingTools.Checked
        ShowToolstripsTooltipsOriginal = frmMain.ToolStripMenuItemShowToolstripsTooltips.Checked
        ShowObjectPropertiesOriginal = frmMain.ToolStripMenuItemShowObjectProperties.Checked
        HideCategoriesOriginal = frmMain.HideCategoriesToolStripMenuItem.Checked
        ShowCategoriesOriginal = frmMain.ShowCategoriesToolStripMenuItem.Checked
        HorizontalViewOriginal = frmMain.HorizontalViewToolStripMenuItem.Checked

        ' The four menu backed options are copied into My.Settings without saving, so the
        ' checkboxes reflect the main form; Cancel's Reload discards these copies.
        My.Settings.ShowLayerWarning = ShowLayerWarningOriginal
        My.Settings.ShowDrawingTools = ShowDrawingToolsOriginal
        My.Settings.ShowToolstripsTooltips = ShowToolstripsTooltipsOriginal
        My.Settings.ShowObjectProperties = ShowObjectPropertiesOriginal

        ' Assigning Checked here can raise the CheckedChanged handlers further down, which write
        ' the same values back to My.Settings and frmMain.
        CheckBoxShowLayerWarning.Checked = My.Settings.ShowLayerWarning
        CheckBoxShowDrawingTools.Checked = My.Settings.ShowDrawingTools
        CheckBoxShowToolstripsTooltips.Checked = My.Settings.ShowToolstripsTooltips
        CheckBoxShowObjectProperties.Checked = My.Settings.ShowObjectProperties
        CheckBoxHidePayitemCategories.Checked = My.Settings.HidePayitemCategories
        CheckBoxSetViewsHorizontal.Checked = My.Settings.SetViewsHorizontal

        CheckBoxAutoLabeling.Checked = My.Settings.AutomaticLabeling
        CheckBoxEnableDebug.Checked = ShowDebugMenuItem

        ' The grid binds directly to My.Settings, so edits in it change the same objects the
        ' checkboxes write to.
        LoadSettingsPropertyGrid()

        LoadUnitDefinitions()
    End Sub
    ''' <summary>
    ''' Mirrors every node of tvPayitems into TreeViewCurrent with all boxes checked. Each copy's
    ''' Tag holds its source node, which RecurseNodesChecked later removes when the copy is
    ''' unchecked.
    ''' </summary>
    Private Sub CategorySelectionSetup()
        Dim nn As TreeNode
        For Each tn As TreeNode In tvPayitems.Nodes
            nn = TreeViewCurrent.Nodes.Add(tn.Text)
            ' Name is the copy's FullPath, e.g. a child "B" under root "A" gets "A\B" with the
            ' default path separator.
            nn.Name = nn.FullPath
            nn.Tag = tn
            nn.Checked = True
            RecurseNodes(tn, nn)
        Next

        ' Assumes tvPayitems has at least one top-level node; Nodes(0) is not guarded.
        TreeViewCurrent.TopNode = TreeViewCurrent.Nodes(0)
        ListSavedPayitemsData()
    End Sub
    ''' <summary>
    ''' Depth-first copy of tn's children under nn, using the same Name, Tag and Checked rules as
    ''' the top level.
    ''' </summary>
    Private Sub RecurseNodes(ByVal tn As TreeNode, ByVal nn As TreeNode)
        Dim cn As TreeNode
        For Each sn As TreeNode In tn.Nodes
            cn = nn.Nodes.Add(sn.Text)
            cn.Name = cn.FullPath
            cn.Tag = sn
            cn.Checked = True
            RecurseNodes(sn, cn)
        Next
    End Sub
    ''' <summary>
    ''' Adds one row per unit definition, with subitems in the order label, parameters, description,
    ''' expression, measurement, type after the name column; the order must match the list view's
    ''' columns.
    ''' </summary>
    Private Sub LoadUnitDefinitions()
        Try
            Dim LVItem As ListViewItem
            For Each UD As UnitDefinitions.UnitDefinition In udefs.UnitsDefinitions
                LVItem = New ListViewItem(UD.UnitName)
                LVItem.SubItems.Add(UD.UnitLabel)
                LVItem.SubItems.Add(UD.UnitParameters)
                LVItem.SubItems.Add(UD.UnitDescription)
                LVItem.SubItems.Add(UD.EvaluationExpression)
                LVItem.SubItems.Add(UD.UnitMeasurement)
                LVItem.SubItems.Add(UD.UnitType)
                ListViewUnitDefinitions.Items.Add(LVItem)
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the backup combo box to the matching files in LocalAppData, then clears Loading so
    ''' later selection changes load the restore tree.
    ''' </summary>
    Private Sub ListSavedPayitemsData()
        Try

            ' The pattern matches names ending in "] PayitemsDB.xml", which is how
            ' SaveOriginalPayitemsData names its backups.
            Dim extension As String = "*] PayitemsDB.xml"
            Dim dataDir As New System.IO.DirectoryInfo(LocalAppData)
            ' The FileInfo objects themselves become the items, which is why the selection handler
            ' and FormClosing cast SelectedItem to IO.FileInfo.
            Me.ComboBoxRestoreFileList.DataSource = dataDir.GetFiles(extension)
            Loading = False
            ' With two or more backups, selecting the last one raises SelectedIndexChanged now
            ' that Loading is False, which fills TreeViewRestore.
            If ComboBoxRestoreFileList.Items.Count > 1 Then
                Me.ComboBoxRestoreFileList.SelectedItem = ComboBoxRestoreFileList.Items(ComboBoxRestoreFileList.Items.Count - 1)
            End If
        Catch ex As System.UnauthorizedAccessException
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Restricts the grid to properties carrying UserScopedSettingAttribute, because a PropertyGrid
    ''' only shows properties that have every attribute in BrowsableAttributes.
    ''' </summary>
    Private Sub LoadSettingsPropertyGrid()
        Me.PropertyGridSettings.SelectedObject = My.Settings
        Dim attr As New System.Configuration.UserScopedSettingAttribute()
        Dim attributes As New System.ComponentModel.AttributeCollection(attr)
        PropertyGridSettings.BrowsableAttributes = attributes
    End Sub
    ''' <summary>
    ''' Reads the chosen backup's category hierarchy and shows it read only in TreeViewRestore so
    ''' the user can inspect it before restoring.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxRestoreFileList.SelectedIndexChanged
        ' Skipped while Loading, because binding the DataSource raises this event before the list
        ' is final.
        If Loading Then Exit Sub
        Try
            TreeViewRestore.Nodes.Clear()
            Dim pn As IO.FileInfo = ComboBoxRestoreFileList.SelectedItem
            ' An empty result or unreadable file ends in an exception at Nodes(0) or in the read,
            ' which is logged and leaves the tree empty.
            Dim RootPayitemCats As PayitemCategory() = EntityManagerDatabase.Root.ReadCategories(pn.FullName)
            Dim cn As New TreeNode
            For Each pc As PayitemCategory In RootPayitemCats
                cn = TreeViewRestore.Nodes.Add(pc.Title)
                RecurseCategories(pc, cn)
            Next
            TreeViewRestore.TopNode = TreeViewRestore.Nodes(0)

        Catch ex As System.UnauthorizedAccessException
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds each subcategory of pi under tn by title, depth first; a category with Categories =
    ''' Nothing is a leaf.
    ''' </summary>
    Private Sub RecurseCategories(ByVal pi As PayitemCategory, ByVal tn As TreeNode)
        Try
            If pi.Categories IsNot Nothing Then
                Dim cn As TreeNode
                For Each pit As PayitemCategory In pi.Categories
                    cn = tn.Nodes.Add(pit.Title)
                    RecurseCategories(pit, cn)
                Next
            End If
        Catch ex As System.UnauthorizedAccessException
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Switches between the two modes: restoring a backup disables pruning of TreeViewCurrent and
    ''' design only clearing, and enables the backup picker and tree.
    ''' </summary>
    Private Sub CheckBoxRestorePrevious_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxRestorePrevious.CheckedChanged
        Dim cb As CheckBox = sender
        TreeViewCurrent.Enabled = Not cb.Checked
        LabelUncheckedCategories.Enabled = Not cb.Checked
        ' Unchecking this box also unchecks CheckBoxClearEmptyTreeNodes through its own handler.
        If cb.Checked = True Then CheckBoxClearNonQuantifyingItems.Checked = Not cb.Checked
        CheckBoxClearNonQuantifyingItems.Enabled = Not cb.Checked
        TreeViewRestore.Enabled = cb.Checked
        ComboBoxRestoreFileList.Enabled = cb.Checked
        ' Re-checking the top-level nodes and collapsing the tree makes sure no earlier pruning
        ' choices carry into a restore.
        If cb.Checked = True Then
            For Each tn As TreeNode In TreeViewCurrent.Nodes
                tn.Checked = True
            Next
            TreeViewCurrent.CollapseAll()
        End If
    End Sub
    ''' <summary>
    ''' Writes the current pay item database to a timestamped file in LocalAppData before any
    ''' pruning, so ListSavedPayitemsData can later offer it as a restore point.
    ''' </summary>
    Public Sub SaveOriginalPayitemsData()
        Try
            Dim fname As String
            'The time stamp in the file name keeps a restart on the same day from overwriting the backup
            If Val(Now.ToString("hh")) < 12 Then
                ' The name is built from a 12-hour clock, with "t" giving the first letter of the
                ' AM/PM designator and "M" appended; e.g. 2:05:09 in the afternoon gives "[02 05
                ' 09 PM] PayitemsDB.xml" after the date under an English culture.
                fname = IO.Path.Combine(LocalAppData, Now.ToString("yyyy-MM-dd [hh mm ss t") & "M] PayitemsDB.xml")
            Else
                fname = IO.Path.Combine(LocalAppData, Now.ToString("yyyy-MM-dd [hh mm ss t") & "M] PayitemsDB.xml")
            End If

            SavePayitemDatabase(False, False, fname)
        Catch ex As System.UnauthorizedAccessException
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Stops the FDOTAECCategoryTitle node from being expanded in the selection tree, so its
    ''' children cannot be picked individually.
    ''' </summary>
    Private Sub TreeViewCurrent_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles TreeViewCurrent.BeforeExpand
        If e.Node.Text = FDOTAECCategoryTitle Then e.Cancel = True
    End Sub
    ''' <summary>
    ''' Clearing design only items can empty categories, so the empty node clean-up option follows
    ''' this box.
    ''' </summary>
    Private Sub CheckBoxClearNonQuantifyingItems_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxClearNonQuantifyingItems.CheckedChanged
        Dim cb As CheckBox = sender
        CheckBoxClearEmptyTreeNodes.Checked = cb.Checked
    End Sub
    ''' <summary>
    ''' Runs for every close. The OK branch applies tree changes in one Try and settings in a second
    ''' Try, so settings are still saved when pay item processing fails.
    ''' </summary>
    Private Sub formOptions_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Cursor = Cursors.WaitCursor
        Select Case SelectOption
            Case SelOpt.OK
                ed_WriteMessage("Adjusting pay items...")
                ed_WriteMessage("Processing may take a minute or two...")
                frmMain.Refresh()
                Me.Enabled = False
                Me.Refresh()
                Try
                    ' Restore mode replaces the whole database from the chosen backup; a missing
                    ' selection throws on pn.FullName and is logged.
                    If CheckBoxRestorePrevious.Checked = True Then
                        Dim pn As IO.FileInfo = ComboBoxRestoreFileList.SelectedItem
                        frmMain.OpenPayitemDatabaseLoad(pn.FullName, True)
                        ed_WriteMessage("Finished restoring pay items.")
                    Else
                        ' Layout is suspended while nodes are removed to avoid redrawing after
                        ' each removal.
                        tvPayitems.SuspendLayout()
                        lvPayitems.SuspendLayout()

                        Dim ItemsModified As Boolean = False
                        ' Removes from tvPayitems the source node of every unchecked node in
                        ' TreeViewCurrent.
                        ItemsModified = RecurseNodesChecked(TreeViewCurrent.Nodes)
                        If ItemsModified = True Then ed_WriteMessage("Modifying pay item categories.")

                        ' Scrolling back to the first node assumes tvPayitems still has one after
                        ' removals.
                        tvPayitems.TopNode = tvPayitems.Nodes(0)
                        tvPayitems.Nodes(0).EnsureVisible()
                        tvPayitems.SelectedNode = tvPayitems.Nodes(0)

                        lvPayitems.ResumeLayout(False)
                        tvPayitems.ResumeLayout(False)

                        ' A design only item is one whose PayItem, with spaces removed, is not
                        ' numeric: "0101 1" becomes "01011" and is kept, while "A-1" is deleted.
                        If CheckBoxClearNonQuantifyingItems.Checked = True Then
                            ed_WriteMessage("Removing design only items.")

                            ' A fresh list is handed to the main form before deletions and then
                            ' passed to UpdateTreeNodes once they are done.
                            frmMain.NodesNeedUpdating = New List(Of TreeNode)
                            tvPayitems.SuspendLayout()
                            lvPayitems.SuspendLayout()
                            For Each LVI As ListViewItem In lvPayitems.Items
                                Dim AttDef As EntityAttributes = TryCast(LVI.Tag, EntityAttributes)
                                If AttDef IsNot Nothing Then
                                    If IsNumeric(AttDef.PayItem.Replace(" ", "")) = False Then
                                        frmMain.DeleteListItem(LVI)
                                        ItemsModified = True
                                    End If
                                End If
                            Next

                            frmMain.UpdateTreeNodes(frmMain.NodesNeedUpdating)
                            tvPayitems.TopNode = tvPayitems.Nodes(0)
                            tvPayitems.Nodes(0).EnsureVisible()
                            tvPayitems.SelectedNode = tvPayitems.Nodes(0)

                            lvPayitems.ResumeLayout(False)
                            tvPayitems.ResumeLayout(False)
                        End If

                        ' Uses the main tree's Checked flags as scratch marks while deciding which
                        ' empty category nodes to remove.
                        If CheckBoxClearEmptyTreeNodes.Checked = True Then
                            tvPayitems.SuspendLayout()
                            ' VB's Or is not short-circuit, so RemoveEmptyNodes runs even when
                            ' ItemsModified is already True.
                            ItemsModified = ItemsModified Or RemoveEmptyNodes()
                            tvPayitems.ResumeLayout(False)
                        End If
                        ' Saving and reloading happen only when something was actually removed,
                        ' reloading from Proj.CustomDatabasePath.
                        If ItemsModified = True Then
                            SavePayitemDatabase(True, False, "")
                            frmMain.OpenPayitemDatabaseLoad(Proj.CustomDatabasePath, True)
                        End If
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ed_WriteMessage("Error. The reason is """ & ex.Message & """.")
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    ed_WriteMessage("Error. The reason is """ & ex.Message & """.")
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
                ' Checkbox values are committed to My.Settings and mirrored onto the main form
                ' menus before Save, so the persisted values and visible menus agree.
                Try
                    ShowDebugMenuItem = CheckBoxEnableDebug.Checked
                    My.Settings.ShowLayerWarning = CheckBoxShowLayerWarning.Checked
                    My.Settings.ShowDrawingTools = CheckBoxShowDrawingTools.Checked
                    My.Settings.ShowToolstripsTooltips = CheckBoxShowToolstripsTooltips.Checked
                    My.Settings.ShowObjectProperties = CheckBoxShowObjectProperties.Checked
                    My.Settings.HidePayitemCategories = CheckBoxHidePayitemCategories.Checked
                    My.Settings.SetViewsHorizontal = CheckBoxSetViewsHorizontal.Checked
                    My.Settings.AutomaticLabeling = CheckBoxAutoLabeling.Checked

                    frmMain.ToolStripMenuItemShowDrawingTools.Checked = My.Settings.ShowDrawingTools
                    frmMain.ToolStripMenuItemShowLayerWarning.Checked = My.Settings.ShowLayerWarning
                    frmMain.ToolStripMenuItemShowToolstripsTooltips.Checked = My.Settings.ShowToolstripsTooltips
                    frmMain.ToolStripMenuItemShowObjectProperties.Checked = My.Settings.ShowObjectProperties

                    My.Settings.Save()

                    ' Reuses the main form's category button handler, passing the hide or show
                    ' menu item as the sender to pick the mode.
                    If CheckBoxHidePayitemCategories.Checked Then
                        frmMain.ToolStripMenuItemsCategories_ButtonClick(frmMain.HideCategoriesToolStripMenuItem, e)
                    Else
                        frmMain.ToolStripMenuItemsCategories_ButtonClick(frmMain.ShowCategoriesToolStripMenuItem, e)
                    End If

                    ' The split container orientation is set directly here as well as the menu
                    ' check state.
                    If CheckBoxSetViewsHorizontal.Checked Then
                        frmMain.HorizontalViewToolStripMenuItem.Checked = True
                        frmMain.SplitContainerMainPayitemCategoriesAndListView.Orientation = Orientation.Horizontal
                    Else
                        frmMain.HorizontalViewToolStripMenuItem.Checked = False
                        frmMain.SplitContainerMainPayitemCategoriesAndListView.Orientation = Orientation.Vertical
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
                ed_WriteMessage("Finished modifying options.")

            ' The live handlers have already written My.Settings and some main form controls, so
            ' both must be put back.
            Case SelOpt.Cancel
                ' Reload drops every unsaved setting change, including the copies written during
                ' Load and any property grid edits.
                My.Settings.Reload()
                frmMain.ToolStripMenuItemShowLayerWarning.Checked = ShowLayerWarningOriginal
                frmMain.ToolStripMenuItemShowDrawingTools.Checked = ShowDrawingToolsOriginal
                ' The drawing toolbar's visibility is toggled live by CheckBoxShowDrawingTools, so
                ' it is restored explicitly too.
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
    ''' Shared between RemoveEmptyNodes and RemoveRecurseNodes and recreated on each
    ''' RemoveEmptyNodes call.
    ''' </summary>
    Dim TNodesToRemove As List(Of TreeNode)
    ''' <summary>
    ''' Returns True if at least one category node was removed from the main tree. Top-level nodes
    ''' are walked only until the FDOTAECCategoryTitle node is reached; it and any nodes after it
    ''' are left alone.
    ''' </summary>
    Private Function RemoveEmptyNodes() As Boolean
        RemoveEmptyNodes = False
        TNodesToRemove = New List(Of TreeNode)

        For Each tn As TreeNode In frmMain.TreeViewPayitems.Nodes
            If tn.Text = FDOTAECCategoryTitle Then Exit For
            RemoveRecurseNodes(tn)
        Next

        ' Only candidates still unchecked are removed; a candidate that was re-checked because a
        ' descendant holds items survives.
        For Each tn As TreeNode In TNodesToRemove
            If Not tn.Checked Then
                tn.Remove()
                RemoveEmptyNodes = True
            End If
        Next
    End Function
    ''' <summary>
    ''' Post-order pass: a node is first marked unchecked, its children are processed, and then it
    ''' becomes a removal candidate if its Tag is not a non-empty Collection. Otherwise it and all
    ''' its ancestors are checked. Example: parent P with an empty Tag and child C holding two
    ''' items: C checks itself and P, P is still listed but stays checked, so neither is removed.
    ''' </summary>
    Private Sub RemoveRecurseNodes(ByVal tn As TreeNode)
        tn.Checked = False
        For Each sn As TreeNode In tn.Nodes
            RemoveRecurseNodes(sn)
        Next
        If tn.Tag Is Nothing OrElse Not TypeOf tn.Tag Is Collection OrElse DirectCast(tn.Tag, Collection).Count = 0 Then
            TNodesToRemove.Add(tn)
            Exit Sub
        End If
        tn.Checked = True
        CheckParent(tn)
    End Sub

    ''' <summary>
    ''' Post-order walk of TreeViewCurrent; for each unchecked copy, clears the item Collection on
    ''' its tvPayitems source node and removes that source node. Children go before parents, so an
    ''' unchecked subtree is emptied bottom-up.
    ''' </summary>
    Private Function RecurseNodesChecked(tnodes As TreeNodeCollection) As Boolean
        ' Static, so every recursive call shares one flag; once set True it stays True for all
        ' later calls, and the result is True whenever any node has been removed.
        Static Changed As Boolean = False
        For Each cNode As TreeNode In tnodes
            Changed = RecurseNodesChecked(cNode.Nodes)
            If cNode.Checked = False Then
                ' The copy's Tag is the source node set in CategorySelectionSetup.
                Dim pNode As TreeNode = cNode.Tag
                Try
                    If pNode.Tag IsNot Nothing Then
                        Dim iColl As Collection = pNode.Tag
                        ' Collection is 1-based; removing from Count down to 1 keeps the remaining
                        ' indexes valid while clearing.
                        For n As Integer = iColl.Count To 1 Step -1
                            iColl.Remove(n)
                        Next
                    End If
                Catch ex As Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
                ' Runs even when clearing failed and was logged, e.g. when the source Tag is not a
                ' Collection.
                pNode.Remove()
                Changed = True
            End If
        Next
        Return Changed
    End Function

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        SelectOption = SelOpt.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' The backup is written before FormClosing prunes anything, so it holds the pre-pruning
    ''' database, and only when at least one category was unchecked.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        If AnyUncheckedNodes(TreeViewCurrent.Nodes) Then SaveOriginalPayitemsData()
        SelectOption = SelOpt.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Depth-first check that returns True at the first unchecked node at any depth, and False for
    ''' Nothing or an all-checked tree.
    ''' </summary>
    Private Function AnyUncheckedNodes(ByVal nodes As Object) As Boolean
        If nodes IsNot Nothing Then
            For Each cNode As TreeNode In DirectCast(nodes, TreeNodeCollection)
                If cNode.Checked = False Then Return True
                If AnyUncheckedNodes(cNode.Nodes) = True Then Return True
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Each assignment raises AfterCheck again, but the Ignore flag in that handler makes the
    ''' nested events return at once.
    ''' </summary>
    Private Sub CheckNodes(ByVal cNode As TreeNode)
        'Check and uncheck all the child nodes
        For Each tn As TreeNode In cNode.Nodes
            tn.Checked = cNode.Checked
            CheckNodes(tn)
        Next
    End Sub
    ''' <summary>
    ''' Walks up to the root, checking each parent whose child on the path is checked, so checking
    ''' one node checks every ancestor.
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
    ''' For each ancestor level, the parent ends checked only if at least one of its children is
    ''' checked. Example: P with children A and B, both unchecked: P becomes unchecked, and so does
    ''' its parent if P was its only checked child.
    ''' </summary>
    Private Sub UnCheckParent(ByVal cNode As TreeNode)
        Do Until cNode.Parent Is Nothing
            For Each tn As TreeNode In cNode.Parent.Nodes
                cNode.Parent.Checked = False
                If tn.Checked = True Then
                    cNode.Parent.Checked = True
                    Exit For
                End If
            Next
            cNode = cNode.Parent
        Loop
    End Sub
    ''' <summary>
    ''' Keeps the selection tree consistent after any check change: the change cascades down to
    ''' descendants, ancestors are checked, and then any ancestor left with no checked children is
    ''' unchecked.
    ''' </summary>
    Private Sub TreeViewCurrent_AfterCheck(ByVal sender As System.Object, ByVal e As TreeViewEventArgs) Handles TreeViewCurrent.AfterCheck
        Dim RootNode As TreeNode = TreeViewCurrent.Nodes(0)
        Dim CheckedNode As TreeNode = e.Node

        ' Static and True when idle; it is set False while handling, so AfterCheck events raised
        ' by the programmatic changes below return without doing anything.
        Static Ignore As Boolean = True
        If Ignore Then
            Ignore = False
            ' Nodes(0) is treated as the root whose state cascades to everything under it.
            If CheckedNode Is RootNode Then
                'Check and uncheck all the child nodes
                CheckNodes(RootNode)
            ElseIf CheckedNode.Text = FDOTAECCategoryTitle Then
                ' The FDOTAECCategoryTitle node is forced back to checked, so it and its children
                ' can never be pruned.
                If CheckedNode.Checked = False Then
                    MsgBox("Sorry, you cannot turn off " & FDOTAECCategoryTitle & " Categories.")
                End If
                CheckedNode.Checked = True
                CheckNodes(CheckedNode)
            Else
                CheckNodes(CheckedNode)
            End If
            'Check parent nodes
            CheckParent(CheckedNode)

            ' Runs after CheckParent so that unchecking a node's last checked sibling also clears
            ' the parent.
            UnCheckParent(CheckedNode)
            Ignore = True
        End If
    End Sub

    ''' <summary>
    ''' These handlers write My.Settings as soon as a box changes, so the property grid shows the
    ''' change; nothing is persisted until OK calls Save.
    ''' </summary>
    Private Sub CheckBoxAutoLabeling_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAutoLabeling.CheckedChanged
        My.Settings.AutomaticLabeling = CheckBoxAutoLabeling.Checked
    End Sub

    Private Sub CheckBoxShowLayerWarning_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxShowLayerWarning.CheckedChanged
        My.Settings.ShowLayerWarning = CheckBoxShowLayerWarning.Checked
    End Sub
    ''' <summary>
    ''' The drawing toolbar shows or hides immediately as a preview; Cancel restores the original
    ''' visibility.
    ''' </summary>
    Private Sub CheckBoxShowDrawingTools_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxShowDrawingTools.CheckedChanged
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
    ''' Hide and show category menu items are kept mutually exclusive while the dialog is open.
    ''' </summary>
    Private Sub CheckBoxHidePayitemCategories_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxHidePayitemCategories.CheckedChanged
        My.Settings.HidePayitemCategories = CheckBoxHidePayitemCategories.Checked
        frmMain.HideCategoriesToolStripMenuItem.Checked = CheckBoxHidePayitemCategories.Checked
        frmMain.ShowCategoriesToolStripMenuItem.Checked = Not CheckBoxHidePayitemCategories.Checked
    End Sub
    Private Sub CheckBoxSetViewsHorizontal_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxSetViewsHorizontal.CheckedChanged
        My.Settings.SetViewsHorizontal = CheckBoxSetViewsHorizontal.Checked
        frmMain.HorizontalViewToolStripMenuItem.Checked = CheckBoxSetViewsHorizontal.Checked
    End Sub
    Private Sub CheckBoxConvertDatabase_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cb As CheckBox = sender
        TreeViewCurrent.Enabled = Not cb.Checked
        TreeViewCurrent.Enabled = Not cb.Checked
        If cb.Checked = True Then
            CheckBoxRestorePrevious.Checked = False
            For Each tn As TreeNode In TreeViewCurrent.Nodes
                tn.Checked = True
            Next
            TreeViewCurrent.CollapseAll()
        End If
        CheckBoxRestorePrevious.Enabled = Not cb.Checked
    End Sub
    ''' <summary>
    ''' After a grid edit, pushes the settings back into the checkboxes; those assignments fire the
    ''' CheckedChanged handlers, which update frmMain live.
    ''' </summary>
    Private Sub PropertyGridSettings_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles PropertyGridSettings.PropertyValueChanged
        Try
            CheckBoxShowLayerWarning.Checked = My.Settings.ShowLayerWarning
            CheckBoxShowDrawingTools.Checked = My.Settings.ShowDrawingTools
            CheckBoxShowToolstripsTooltips.Checked = My.Settings.ShowToolstripsTooltips
            CheckBoxShowObjectProperties.Checked = My.Settings.ShowObjectProperties
            CheckBoxHidePayitemCategories.Checked = My.Settings.HidePayitemCategories
            CheckBoxSetViewsHorizontal.Checked = My.Settings.SetViewsHorizontal
            CheckBoxAutoLabeling.Checked = My.Settings.AutomaticLabeling
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Current scope is " & System.Reflection.MethodBase.GetCurrentMethod.Name)
            Main.Log.Error("Exception: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Current scope is " & System.Reflection.MethodBase.GetCurrentMethod.Name)
            Main.Log.Error("Exception: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a tab-specific note in Label1; refreshing the grid on entry picks up values the
    ''' checkboxes wrote to My.Settings.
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
            ' A blank or whitespace-only UnitDefinitionFile selects the embedded resource message.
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

    Private Sub ListViewBOEData_ColumnClick(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.ColumnClickEventArgs)
        Dim lv As ListView = DirectCast(sender, ListView)

        ' Toggle the ListViewItemSorter property to change the sort 
        ' direction.
        If (lv.Sorting = System.Windows.Forms.SortOrder.Ascending) Then
            lv.Sorting = System.Windows.Forms.SortOrder.Descending
        Else
            lv.Sorting = System.Windows.Forms.SortOrder.Ascending
        End If

        ' Set the ListViewItemSorter property to a new ListViewItemComparer
        ' object. Setting this property immediately sorts the 
        ' ListView using the ListViewItemComparer object.
        lv.ListViewItemSorter = New ListViewItemComparer(e.Column, lv)

        lv.Sort()

        ' This is trick to get it to anchor to the left side of the column
        lv.ListViewItemSorter = Nothing
    End Sub
End Class
End Namespace

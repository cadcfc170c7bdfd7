<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowBlocks
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ImageListLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItemFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemAddDWG = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripComboBoxBlockLibraries = New System.Windows.Forms.ToolStripComboBox()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LargeIconToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SmallIconToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DetailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListViewBlockLibrary = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStripListView = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemCopyLocal = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemLayoutSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorTop = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InverseSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectGraphicsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemClearChecked = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorMiddle = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemDeleteChecked = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemEditSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemCreateBlockIcons = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorBottom = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemConvertSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1.SuspendLayout()
        Me.ContextMenuStripListView.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageListLarge
        '
        Me.ImageListLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListLarge.ImageSize = New System.Drawing.Size(64, 64)
        Me.ImageListLarge.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageListSmall
        '
        Me.ImageListSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListSmall.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListSmall.TransparentColor = System.Drawing.Color.Transparent
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemFile, Me.ToolStripComboBoxBlockLibraries, Me.ViewToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(688, 27)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItemFile
        '
        Me.ToolStripMenuItemFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripMenuItemFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemAddDWG, Me.ToolStripSeparator3, Me.RefreshToolStripMenuItem})
        Me.ToolStripMenuItemFile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItemFile.Name = "ToolStripMenuItemFile"
        Me.ToolStripMenuItemFile.Size = New System.Drawing.Size(37, 23)
        Me.ToolStripMenuItemFile.Text = "File"
        Me.ToolStripMenuItemFile.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        '
        'ToolStripMenuItemAddDWG
        '
        Me.ToolStripMenuItemAddDWG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripMenuItemAddDWG.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItemAddDWG.Name = "ToolStripMenuItemAddDWG"
        Me.ToolStripMenuItemAddDWG.Size = New System.Drawing.Size(130, 22)
        Me.ToolStripMenuItemAddDWG.Text = "Open/Add"
        Me.ToolStripMenuItemAddDWG.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.ToolStripMenuItemAddDWG.ToolTipText = "Open any drawing document and list block items."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(127, 6)
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.RefreshToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshToolStripMenuItem.Size = New System.Drawing.Size(130, 22)
        Me.RefreshToolStripMenuItem.Text = "Refresh"
        Me.RefreshToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.RefreshToolStripMenuItem.ToolTipText = "Read the currently selected document and display block items."
        '
        'ToolStripComboBoxBlockLibraries
        '
        Me.ToolStripComboBoxBlockLibraries.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxBlockLibraries.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.ToolStripComboBoxBlockLibraries.Name = "ToolStripComboBoxBlockLibraries"
        Me.ToolStripComboBoxBlockLibraries.Size = New System.Drawing.Size(140, 23)
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LargeIconToolStripMenuItem, Me.SmallIconToolStripMenuItem, Me.ListToolStripMenuItem, Me.DetailsToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 23)
        Me.ViewToolStripMenuItem.Text = "View"
        '
        'LargeIconToolStripMenuItem
        '
        Me.LargeIconToolStripMenuItem.Name = "LargeIconToolStripMenuItem"
        Me.LargeIconToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.LargeIconToolStripMenuItem.Text = "&LargeIcon"
        '
        'SmallIconToolStripMenuItem
        '
        Me.SmallIconToolStripMenuItem.Name = "SmallIconToolStripMenuItem"
        Me.SmallIconToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.SmallIconToolStripMenuItem.Text = "&SmallIcon"
        '
        'ListToolStripMenuItem
        '
        Me.ListToolStripMenuItem.Name = "ListToolStripMenuItem"
        Me.ListToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.ListToolStripMenuItem.Text = "&List"
        '
        'DetailsToolStripMenuItem
        '
        Me.DetailsToolStripMenuItem.Checked = True
        Me.DetailsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DetailsToolStripMenuItem.Name = "DetailsToolStripMenuItem"
        Me.DetailsToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.DetailsToolStripMenuItem.Text = "&Details"
        '
        'ListViewBlockLibrary
        '
        Me.ListViewBlockLibrary.CheckBoxes = True
        Me.ListViewBlockLibrary.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.ListViewBlockLibrary.ContextMenuStrip = Me.ContextMenuStripListView
        Me.ListViewBlockLibrary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewBlockLibrary.FullRowSelect = True
        Me.ListViewBlockLibrary.GridLines = True
        Me.ListViewBlockLibrary.HideSelection = False
        Me.ListViewBlockLibrary.LabelEdit = True
        Me.ListViewBlockLibrary.LargeImageList = Me.ImageListLarge
        Me.ListViewBlockLibrary.Location = New System.Drawing.Point(0, 27)
        Me.ListViewBlockLibrary.Name = "ListViewBlockLibrary"
        Me.ListViewBlockLibrary.Size = New System.Drawing.Size(688, 377)
        Me.ListViewBlockLibrary.SmallImageList = Me.ImageListSmall
        Me.ListViewBlockLibrary.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListViewBlockLibrary.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.ListViewBlockLibrary, "Right-click for options.  Left-click to edit name.")
        Me.ListViewBlockLibrary.UseCompatibleStateImageBehavior = False
        Me.ListViewBlockLibrary.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Block Name"
        Me.ColumnHeader1.Width = 110
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Annotative"
        Me.ColumnHeader2.Width = 110
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Scaling Type"
        Me.ColumnHeader3.Width = 110
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "IsDynamicblock"
        Me.ColumnHeader4.Width = 110
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Scale"
        Me.ColumnHeader5.Width = 110
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Rotation"
        Me.ColumnHeader6.Width = 110
        '
        'ContextMenuStripListView
        '
        Me.ContextMenuStripListView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemCopyLocal, Me.ToolStripMenuItemLayoutSelected, Me.ToolStripSeparatorTop, Me.SelectAllToolStripMenuItem, Me.InverseSelectionToolStripMenuItem, Me.SelectGraphicsToolStripMenuItem, Me.ToolStripMenuItemClearChecked, Me.ToolStripSeparatorMiddle, Me.ToolStripMenuItemDeleteChecked, Me.ToolStripMenuItemEditSelected, Me.ToolStripMenuItemCreateBlockIcons, Me.ToolStripSeparatorBottom, Me.ToolStripMenuItemConvertSelected})
        Me.ContextMenuStripListView.Name = "ContextMenuStripListView"
        Me.ContextMenuStripListView.Size = New System.Drawing.Size(211, 242)
        '
        'ToolStripMenuItemCopyLocal
        '
        Me.ToolStripMenuItemCopyLocal.Name = "ToolStripMenuItemCopyLocal"
        Me.ToolStripMenuItemCopyLocal.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItemCopyLocal.Text = "Copy Checked Local"
        Me.ToolStripMenuItemCopyLocal.ToolTipText = "Copy block definitions from a block library or drawing to the current drawing doc" & _
            "ument."
        '
        'ToolStripMenuItemLayoutSelected
        '
        Me.ToolStripMenuItemLayoutSelected.Name = "ToolStripMenuItemLayoutSelected"
        Me.ToolStripMenuItemLayoutSelected.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItemLayoutSelected.Text = "Layout Checked"
        Me.ToolStripMenuItemLayoutSelected.ToolTipText = "Insert each check block in to a grid layout for graphical display."
        '
        'ToolStripSeparatorTop
        '
        Me.ToolStripSeparatorTop.Name = "ToolStripSeparatorTop"
        Me.ToolStripSeparatorTop.Size = New System.Drawing.Size(199, 6)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select All"
        Me.SelectAllToolStripMenuItem.ToolTipText = "Select and check all block items."
        '
        'InverseSelectionToolStripMenuItem
        '
        Me.InverseSelectionToolStripMenuItem.Name = "InverseSelectionToolStripMenuItem"
        Me.InverseSelectionToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.InverseSelectionToolStripMenuItem.Text = "Inverse Select"
        Me.InverseSelectionToolStripMenuItem.ToolTipText = "Inverse the current checked block items."
        '
        'SelectGraphicsToolStripMenuItem
        '
        Me.SelectGraphicsToolStripMenuItem.Name = "SelectGraphicsToolStripMenuItem"
        Me.SelectGraphicsToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.SelectGraphicsToolStripMenuItem.Text = "Check by Graphics"
        Me.SelectGraphicsToolStripMenuItem.ToolTipText = "Select blocks from the drawing to check items."
        '
        'ToolStripMenuItemClearChecked
        '
        Me.ToolStripMenuItemClearChecked.Name = "ToolStripMenuItemClearChecked"
        Me.ToolStripMenuItemClearChecked.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItemClearChecked.Text = "Clear Checked"
        Me.ToolStripMenuItemClearChecked.ToolTipText = "Clear the checks for all list items."
        '
        'ToolStripSeparatorMiddle
        '
        Me.ToolStripSeparatorMiddle.Name = "ToolStripSeparatorMiddle"
        Me.ToolStripSeparatorMiddle.Size = New System.Drawing.Size(199, 6)
        '
        'ToolStripMenuItemDeleteChecked
        '
        Me.ToolStripMenuItemDeleteChecked.Name = "ToolStripMenuItemDeleteChecked"
        Me.ToolStripMenuItemDeleteChecked.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItemDeleteChecked.Text = "Delete Checked"
        Me.ToolStripMenuItemDeleteChecked.ToolTipText = "Delete block definitions and all references from this drawing document."
        '
        'ToolStripMenuItemEditSelected
        '
        Me.ToolStripMenuItemEditSelected.Name = "ToolStripMenuItemEditSelected"
        Me.ToolStripMenuItemEditSelected.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItemEditSelected.Text = "Edit Checked Block(s)"
        Me.ToolStripMenuItemEditSelected.ToolTipText = "Edit attibutes available to apply to new blocks during conversion."
        '
        'ToolStripMenuItemCreateBlockIcons
        '
        Me.ToolStripMenuItemCreateBlockIcons.Name = "ToolStripMenuItemCreateBlockIcons"
        Me.ToolStripMenuItemCreateBlockIcons.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItemCreateBlockIcons.Text = "Create Checked Icon(s)"
        Me.ToolStripMenuItemCreateBlockIcons.ToolTipText = "Create block icon images for current drawing document."
        '
        'ToolStripSeparatorBottom
        '
        Me.ToolStripSeparatorBottom.Name = "ToolStripSeparatorBottom"
        Me.ToolStripSeparatorBottom.Size = New System.Drawing.Size(199, 6)
        '
        'ToolStripMenuItemConvertSelected
        '
        Me.ToolStripMenuItemConvertSelected.Name = "ToolStripMenuItemConvertSelected"
        Me.ToolStripMenuItemConvertSelected.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItemConvertSelected.Text = "Convert Checked Block(s)"
        Me.ToolStripMenuItemConvertSelected.ToolTipText = "Convert checked blocks as found in current drawing document."
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "Drawing Files|*.dwg|Template Files|*.dwt|All files|*.*"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 404)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(688, 22)
        Me.StatusStrip1.TabIndex = 6
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(39, 17)
        Me.ToolStripStatusLabel1.Text = "Ready"
        '
        'frmShowBlocks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(688, 426)
        Me.Controls.Add(Me.ListViewBlockLibrary)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "frmShowBlocks"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmShowBlocks1"
        Me.TopMost = True
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ContextMenuStripListView.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ImageListLarge As System.Windows.Forms.ImageList
    Friend WithEvents ImageListSmall As System.Windows.Forms.ImageList

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripComboBoxBlockLibraries As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ListViewBlockLibrary As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripMenuItemFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolStripMenuItemAddDWG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenuStripListView As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemDeleteChecked As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InverseSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorMiddle As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemCreateBlockIcons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCopyLocal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorTop As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparatorBottom As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemConvertSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemLayoutSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripMenuItemEditSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LargeIconToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SmallIconToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectGraphicsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemClearChecked As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
End Class

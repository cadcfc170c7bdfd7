<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formMain))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemRecentFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripTextBoxPayItemSearch = New System.Windows.Forms.ToolStripTextBox()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControlMain = New System.Windows.Forms.TabControl()
        Me.TabPageAECMergeDB = New System.Windows.Forms.TabPage()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TreeViewFloridaCategories = New System.Windows.Forms.TreeView()
        Me.ImageListEntity = New System.Windows.Forms.ImageList(Me.components)
        Me.ListViewPayItemsAEC = New System.Windows.Forms.ListView()
        Me.ColumnHeaderPayItem1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderDescription1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderGroupID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderSpecYear = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderComputeMethod1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderComputeMethodDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStripListviewPayitemsAEC = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemEditAddAEC = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemRemoveAEC = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialogAECMergeDB = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialogFloridaCategories = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialogAEC = New System.Windows.Forms.SaveFileDialog()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControlMain.SuspendLayout()
        Me.TabPageAECMergeDB.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.ContextMenuStripListviewPayitemsAEC.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 521)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1180, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(39, 17)
        Me.ToolStripStatusLabel1.Text = "Ready"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.ToolStripTextBoxPayItemSearch, Me.HelpToolStripMenuItem, Me.ToolStripMenuItemSearch})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.ShowItemToolTips = True
        Me.MenuStrip1.Size = New System.Drawing.Size(1180, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.toolStripSeparator, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.toolStripSeparator1, Me.PrintToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.ToolStripMenuItemRecentFiles, Me.toolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Image = CType(resources.GetObject("NewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.NewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.NewToolStripMenuItem.Text = "&New"
        Me.NewToolStripMenuItem.Visible = False
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.OpenToolStripMenuItem.Text = "&Open"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(143, 6)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.SaveToolStripMenuItem.Text = "&Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save &As"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(143, 6)
        Me.toolStripSeparator1.Visible = False
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Image = CType(resources.GetObject("PrintToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.PrintToolStripMenuItem.Text = "&Print"
        Me.PrintToolStripMenuItem.Visible = False
        '
        'PrintPreviewToolStripMenuItem
        '
        Me.PrintPreviewToolStripMenuItem.Image = CType(resources.GetObject("PrintPreviewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintPreviewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.PrintPreviewToolStripMenuItem.Text = "Print Pre&view"
        Me.PrintPreviewToolStripMenuItem.Visible = False
        '
        'ToolStripMenuItemRecentFiles
        '
        Me.ToolStripMenuItemRecentFiles.Name = "ToolStripMenuItemRecentFiles"
        Me.ToolStripMenuItemRecentFiles.Size = New System.Drawing.Size(146, 22)
        Me.ToolStripMenuItemRecentFiles.Text = "Recent Files"
        Me.ToolStripMenuItemRecentFiles.Visible = False
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(143, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem, Me.toolStripSeparator3, Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.toolStripSeparator4, Me.SelectAllToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.EditToolStripMenuItem.Text = "&Edit"
        Me.EditToolStripMenuItem.Visible = False
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.UndoToolStripMenuItem.Text = "&Undo"
        '
        'RedoToolStripMenuItem
        '
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.RedoToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.RedoToolStripMenuItem.Text = "&Redo"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(141, 6)
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Image = CType(resources.GetObject("CutToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CutToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.CutToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.CutToolStripMenuItem.Text = "Cu&t"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Image = CType(resources.GetObject("CopyToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.CopyToolStripMenuItem.Text = "&Copy"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Image = CType(resources.GetObject("PasteToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PasteToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.PasteToolStripMenuItem.Text = "&Paste"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(141, 6)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select &All"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CustomizeToolStripMenuItem, Me.OptionsToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        Me.ToolsToolStripMenuItem.Visible = False
        '
        'CustomizeToolStripMenuItem
        '
        Me.CustomizeToolStripMenuItem.Name = "CustomizeToolStripMenuItem"
        Me.CustomizeToolStripMenuItem.Size = New System.Drawing.Size(130, 22)
        Me.CustomizeToolStripMenuItem.Text = "&Customize"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(130, 22)
        Me.OptionsToolStripMenuItem.Text = "&Options"
        '
        'ToolStripTextBoxPayItemSearch
        '
        Me.ToolStripTextBoxPayItemSearch.AcceptsTab = True
        Me.ToolStripTextBoxPayItemSearch.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ToolStripTextBoxPayItemSearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ToolStripTextBoxPayItemSearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ToolStripTextBoxPayItemSearch.Enabled = False
        Me.ToolStripTextBoxPayItemSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ToolStripTextBoxPayItemSearch.Name = "ToolStripTextBoxPayItemSearch"
        Me.ToolStripTextBoxPayItemSearch.Size = New System.Drawing.Size(85, 20)
        Me.ToolStripTextBoxPayItemSearch.Text = "0000000000"
        Me.ToolStripTextBoxPayItemSearch.ToolTipText = "Enter pay item to find"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.IndexToolStripMenuItem, Me.SearchToolStripMenuItem, Me.toolStripSeparator5, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.ContentsToolStripMenuItem.Text = "&Contents"
        Me.ContentsToolStripMenuItem.Visible = False
        '
        'IndexToolStripMenuItem
        '
        Me.IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        Me.IndexToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.IndexToolStripMenuItem.Text = "&Index"
        Me.IndexToolStripMenuItem.Visible = False
        '
        'SearchToolStripMenuItem
        '
        Me.SearchToolStripMenuItem.Name = "SearchToolStripMenuItem"
        Me.SearchToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.SearchToolStripMenuItem.Text = "&Search"
        Me.SearchToolStripMenuItem.Visible = False
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(119, 6)
        Me.toolStripSeparator5.Visible = False
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'ToolStripMenuItemSearch
        '
        Me.ToolStripMenuItemSearch.AutoToolTip = True
        Me.ToolStripMenuItemSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripMenuItemSearch.Enabled = False
        Me.ToolStripMenuItemSearch.Image = My.Resources.Resources.Search
        Me.ToolStripMenuItemSearch.Name = "ToolStripMenuItemSearch"
        Me.ToolStripMenuItemSearch.Size = New System.Drawing.Size(28, 20)
        Me.ToolStripMenuItemSearch.Text = "ToolStripMenuItem1"
        Me.ToolStripMenuItemSearch.ToolTipText = "Find Pay item in database"
        Me.ToolStripMenuItemSearch.Visible = False
        '
        'TabControlMain
        '
        Me.TabControlMain.Controls.Add(Me.TabPageAECMergeDB)
        Me.TabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlMain.Location = New System.Drawing.Point(0, 24)
        Me.TabControlMain.Name = "TabControlMain"
        Me.TabControlMain.SelectedIndex = 0
        Me.TabControlMain.Size = New System.Drawing.Size(1180, 497)
        Me.TabControlMain.TabIndex = 4
        '
        'TabPageAECMergeDB
        '
        Me.TabPageAECMergeDB.Controls.Add(Me.SplitContainer2)
        Me.TabPageAECMergeDB.Location = New System.Drawing.Point(4, 22)
        Me.TabPageAECMergeDB.Name = "TabPageAECMergeDB"
        Me.TabPageAECMergeDB.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAECMergeDB.Size = New System.Drawing.Size(1172, 471)
        Me.TabPageAECMergeDB.TabIndex = 2
        Me.TabPageAECMergeDB.Text = "Pay Item List"
        Me.TabPageAECMergeDB.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.TreeViewFloridaCategories)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.ListViewPayItemsAEC)
        Me.SplitContainer2.Size = New System.Drawing.Size(1166, 465)
        Me.SplitContainer2.SplitterDistance = 165
        Me.SplitContainer2.TabIndex = 2
        '
        'TreeViewFloridaCategories
        '
        Me.TreeViewFloridaCategories.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewFloridaCategories.ForeColor = System.Drawing.Color.DarkGreen
        Me.TreeViewFloridaCategories.FullRowSelect = True
        Me.TreeViewFloridaCategories.HideSelection = False
        Me.TreeViewFloridaCategories.ImageIndex = 0
        Me.TreeViewFloridaCategories.ImageList = Me.ImageListEntity
        Me.TreeViewFloridaCategories.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewFloridaCategories.Name = "TreeViewFloridaCategories"
        Me.TreeViewFloridaCategories.SelectedImageIndex = 0
        Me.TreeViewFloridaCategories.ShowLines = False
        Me.TreeViewFloridaCategories.Size = New System.Drawing.Size(165, 465)
        Me.TreeViewFloridaCategories.TabIndex = 0
        '
        'ImageListEntity
        '
        Me.ImageListEntity.ImageStream = CType(resources.GetObject("ImageListEntity.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListEntity.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListEntity.Images.SetKeyName(0, "Truck.png")
        Me.ImageListEntity.Images.SetKeyName(1, "Truck.png")
        Me.ImageListEntity.Images.SetKeyName(2, "PaintBrush.png")
        Me.ImageListEntity.Images.SetKeyName(3, "Options.png")
        Me.ImageListEntity.Images.SetKeyName(4, "Calculator.png")
        Me.ImageListEntity.Images.SetKeyName(5, "CalculatorChecked.png")
        Me.ImageListEntity.Images.SetKeyName(6, "FolderClosed.png")
        Me.ImageListEntity.Images.SetKeyName(7, "FolderOpened.png")
        '
        'ListViewPayItemsAEC
        '
        Me.ListViewPayItemsAEC.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderPayItem1, Me.ColumnHeaderDescription1, Me.ColumnHeaderGroupID, Me.ColumnHeaderSpecYear, Me.ColumnHeaderComputeMethod1, Me.ColumnHeaderComputeMethodDescription})
        Me.ListViewPayItemsAEC.ContextMenuStrip = Me.ContextMenuStripListviewPayitemsAEC
        Me.ListViewPayItemsAEC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewPayItemsAEC.ForeColor = System.Drawing.Color.DarkGreen
        Me.ListViewPayItemsAEC.FullRowSelect = True
        Me.ListViewPayItemsAEC.GridLines = True
        Me.ListViewPayItemsAEC.HideSelection = False
        Me.ListViewPayItemsAEC.Location = New System.Drawing.Point(0, 0)
        Me.ListViewPayItemsAEC.Name = "ListViewPayItemsAEC"
        Me.ListViewPayItemsAEC.Size = New System.Drawing.Size(997, 465)
        Me.ListViewPayItemsAEC.SmallImageList = Me.ImageListEntity
        Me.ListViewPayItemsAEC.TabIndex = 0
        Me.ListViewPayItemsAEC.UseCompatibleStateImageBehavior = False
        Me.ListViewPayItemsAEC.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderPayItem1
        '
        Me.ColumnHeaderPayItem1.Text = "Pay Item"
        Me.ColumnHeaderPayItem1.Width = 110
        '
        'ColumnHeaderDescription1
        '
        Me.ColumnHeaderDescription1.Text = "Description"
        Me.ColumnHeaderDescription1.Width = 310
        '
        'ColumnHeaderGroupID
        '
        Me.ColumnHeaderGroupID.Text = "Group"
        Me.ColumnHeaderGroupID.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeaderGroupID.Width = 42
        '
        'ColumnHeaderSpecYear
        '
        Me.ColumnHeaderSpecYear.Text = "Year"
        Me.ColumnHeaderSpecYear.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeaderSpecYear.Width = 42
        '
        'ColumnHeaderComputeMethod1
        '
        Me.ColumnHeaderComputeMethod1.Text = "Compute Method"
        Me.ColumnHeaderComputeMethod1.Width = 275
        '
        'ColumnHeaderComputeMethodDescription
        '
        Me.ColumnHeaderComputeMethodDescription.Text = "Compute Method Description"
        Me.ColumnHeaderComputeMethodDescription.Width = 210
        '
        'ContextMenuStripListviewPayitemsAEC
        '
        Me.ContextMenuStripListviewPayitemsAEC.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemEditAddAEC, Me.ToolStripSeparator7, Me.ToolStripMenuItemRemoveAEC})
        Me.ContextMenuStripListviewPayitemsAEC.Name = "ContextMenuStripListviewPayitems"
        Me.ContextMenuStripListviewPayitemsAEC.Size = New System.Drawing.Size(122, 54)
        '
        'ToolStripMenuItemEditAddAEC
        '
        Me.ToolStripMenuItemEditAddAEC.Name = "ToolStripMenuItemEditAddAEC"
        Me.ToolStripMenuItemEditAddAEC.Size = New System.Drawing.Size(121, 22)
        Me.ToolStripMenuItemEditAddAEC.Text = "&Edit/Add"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(118, 6)
        '
        'ToolStripMenuItemRemoveAEC
        '
        Me.ToolStripMenuItemRemoveAEC.Name = "ToolStripMenuItemRemoveAEC"
        Me.ToolStripMenuItemRemoveAEC.Size = New System.Drawing.Size(121, 22)
        Me.ToolStripMenuItemRemoveAEC.Text = "&Remove"
        '
        'OpenFileDialogAECMergeDB
        '
        Me.OpenFileDialogAECMergeDB.DefaultExt = "XML"
        Me.OpenFileDialogAECMergeDB.FileName = "AECMERGE.XML"
        Me.OpenFileDialogAECMergeDB.Filter = "XML files|*.xml|All files|*.*"
        Me.OpenFileDialogAECMergeDB.Title = "Open AEC Merge Pay Items Database"
        '
        'OpenFileDialogFloridaCategories
        '
        Me.OpenFileDialogFloridaCategories.DefaultExt = "xml"
        Me.OpenFileDialogFloridaCategories.FileName = "FloridaCategories.xml"
        Me.OpenFileDialogFloridaCategories.Filter = "XML files|*.xml|All files|*.*"
        Me.OpenFileDialogFloridaCategories.Title = "Open Florida Categories database"
        '
        'SaveFileDialogAEC
        '
        Me.SaveFileDialogAEC.DefaultExt = "XML"
        Me.SaveFileDialogAEC.FileName = "AECMERGE.XML"
        Me.SaveFileDialogAEC.Filter = "XML files|*.xml|All files|*.*"
        Me.SaveFileDialogAEC.Title = "Save Pay Items Database"
        '
        'formMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 543)
        Me.Controls.Add(Me.TabControlMain)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(653, 369)
        Me.Name = "formMain"
        Me.Text = "AEC Merge - Pay Items Database Editor"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControlMain.ResumeLayout(False)
        Me.TabPageAECMergeDB.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.ContextMenuStripListviewPayitemsAEC.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RedoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControlMain As System.Windows.Forms.TabControl
    Friend WithEvents ImageListEntity As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripTextBoxPayItemSearch As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripMenuItemSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemRecentFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPageAECMergeDB As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeViewFloridaCategories As TreeView
    Friend WithEvents ListViewPayItemsAEC As ListView
    Friend WithEvents ColumnHeaderPayItem1 As ColumnHeader
    Friend WithEvents ColumnHeaderDescription1 As ColumnHeader
    Friend WithEvents ColumnHeaderGroupID As ColumnHeader
    Friend WithEvents ColumnHeaderSpecYear As ColumnHeader
    Friend WithEvents ColumnHeaderComputeMethod1 As ColumnHeader
    Friend WithEvents ColumnHeaderComputeMethodDescription As ColumnHeader
    Friend WithEvents OpenFileDialogAECMergeDB As OpenFileDialog
    Friend WithEvents ContextMenuStripListviewPayitemsAEC As ContextMenuStrip
    Friend WithEvents ToolStripMenuItemEditAddAEC As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemRemoveAEC As ToolStripMenuItem
    Friend WithEvents OpenFileDialogFloridaCategories As OpenFileDialog
    Friend WithEvents SaveFileDialogAEC As System.Windows.Forms.SaveFileDialog
End Class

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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(formMain))
        StatusStrip1 = New StatusStrip()
        ToolStripStatusLabel1 = New ToolStripStatusLabel()
        MenuStrip1 = New MenuStrip()
        FileToolStripMenuItem = New ToolStripMenuItem()
        NewToolStripMenuItem = New ToolStripMenuItem()
        OpenToolStripMenuItem = New ToolStripMenuItem()
        toolStripSeparator = New ToolStripSeparator()
        SaveToolStripMenuItem = New ToolStripMenuItem()
        SaveAsToolStripMenuItem = New ToolStripMenuItem()
        toolStripSeparator1 = New ToolStripSeparator()
        PrintToolStripMenuItem = New ToolStripMenuItem()
        PrintPreviewToolStripMenuItem = New ToolStripMenuItem()
        ToolStripMenuItemRecentFiles = New ToolStripMenuItem()
        toolStripSeparator2 = New ToolStripSeparator()
        ExitToolStripMenuItem = New ToolStripMenuItem()
        EditToolStripMenuItem = New ToolStripMenuItem()
        UndoToolStripMenuItem = New ToolStripMenuItem()
        RedoToolStripMenuItem = New ToolStripMenuItem()
        toolStripSeparator3 = New ToolStripSeparator()
        CutToolStripMenuItem = New ToolStripMenuItem()
        CopyToolStripMenuItem = New ToolStripMenuItem()
        PasteToolStripMenuItem = New ToolStripMenuItem()
        toolStripSeparator4 = New ToolStripSeparator()
        SelectAllToolStripMenuItem = New ToolStripMenuItem()
        ToolsToolStripMenuItem = New ToolStripMenuItem()
        CustomizeToolStripMenuItem = New ToolStripMenuItem()
        OptionsToolStripMenuItem = New ToolStripMenuItem()
        ToolStripTextBoxPayItemSearch = New ToolStripTextBox()
        HelpToolStripMenuItem = New ToolStripMenuItem()
        ContentsToolStripMenuItem = New ToolStripMenuItem()
        IndexToolStripMenuItem = New ToolStripMenuItem()
        SearchToolStripMenuItem = New ToolStripMenuItem()
        toolStripSeparator5 = New ToolStripSeparator()
        AboutToolStripMenuItem = New ToolStripMenuItem()
        ToolStripMenuItemSearch = New ToolStripMenuItem()
        TabControlMain = New TabControl()
        TabPageEntityManagerDB = New TabPage()
        SplitContainer1 = New SplitContainer()
        TreeViewCategories = New TreeView()
        ImageListEntity = New ImageList(components)
        ListViewPayItemsEMX = New ListView()
        ColumnHeaderPayItem = New ColumnHeader()
        ColumnHeaderDescription = New ColumnHeader()
        ColumnHeaderLayer = New ColumnHeader()
        ColumnHeaderBlock = New ColumnHeader()
        ColumnHeaderBlockLibrary = New ColumnHeader()
        ColumnHeaderComputeMethod = New ColumnHeader()
        ContextMenuStripListviewPayitemsEMX = New ContextMenuStrip(components)
        ToolStripMenuItemEditAddEMX = New ToolStripMenuItem()
        ToolStripSeparator6 = New ToolStripSeparator()
        ToolStripMenuItemRemoveEMX = New ToolStripMenuItem()
        OpenFileDialogEntityManagerDB = New OpenFileDialog()
        SaveFileDialogEMX = New SaveFileDialog()
        StatusStrip1.SuspendLayout()
        MenuStrip1.SuspendLayout()
        TabControlMain.SuspendLayout()
        TabPageEntityManagerDB.SuspendLayout()
        CType(SplitContainer1, ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer1.Panel1.SuspendLayout()
        SplitContainer1.Panel2.SuspendLayout()
        SplitContainer1.SuspendLayout()
        ContextMenuStripListviewPayitemsEMX.SuspendLayout()
        SuspendLayout()
        ' 
        ' StatusStrip1
        ' 
        StatusStrip1.Items.AddRange(New ToolStripItem() {ToolStripStatusLabel1})
        StatusStrip1.Location = New Point(0, 521)
        StatusStrip1.Name = "StatusStrip1"
        StatusStrip1.Size = New Size(1180, 22)
        StatusStrip1.TabIndex = 2
        StatusStrip1.Text = "StatusStrip1"
        ' 
        ' ToolStripStatusLabel1
        ' 
        ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        ToolStripStatusLabel1.Size = New Size(39, 17)
        ToolStripStatusLabel1.Text = "Ready"
        ' 
        ' MenuStrip1
        ' 
        MenuStrip1.Items.AddRange(New ToolStripItem() {FileToolStripMenuItem, EditToolStripMenuItem, ToolsToolStripMenuItem, ToolStripTextBoxPayItemSearch, HelpToolStripMenuItem, ToolStripMenuItemSearch})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.ShowItemToolTips = True
        MenuStrip1.Size = New Size(1180, 24)
        MenuStrip1.TabIndex = 3
        MenuStrip1.Text = "MenuStrip1"
        ' 
        ' FileToolStripMenuItem
        ' 
        FileToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {NewToolStripMenuItem, OpenToolStripMenuItem, toolStripSeparator, SaveToolStripMenuItem, SaveAsToolStripMenuItem, toolStripSeparator1, PrintToolStripMenuItem, PrintPreviewToolStripMenuItem, ToolStripMenuItemRecentFiles, toolStripSeparator2, ExitToolStripMenuItem})
        FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        FileToolStripMenuItem.Size = New Size(37, 20)
        FileToolStripMenuItem.Text = "&File"
        ' 
        ' NewToolStripMenuItem
        ' 
        NewToolStripMenuItem.Image = CType(resources.GetObject("NewToolStripMenuItem.Image"), Image)
        NewToolStripMenuItem.ImageTransparentColor = Color.Magenta
        NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        NewToolStripMenuItem.ShortcutKeys = CType((Keys.Control Or Keys.N), Keys)
        NewToolStripMenuItem.Size = New Size(146, 22)
        NewToolStripMenuItem.Text = "&New"
        NewToolStripMenuItem.Visible = False
        ' 
        ' OpenToolStripMenuItem
        ' 
        OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), Image)
        OpenToolStripMenuItem.ImageTransparentColor = Color.Magenta
        OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        OpenToolStripMenuItem.ShortcutKeys = CType((Keys.Control Or Keys.O), Keys)
        OpenToolStripMenuItem.Size = New Size(146, 22)
        OpenToolStripMenuItem.Text = "&Open"
        ' 
        ' toolStripSeparator
        ' 
        toolStripSeparator.Name = "toolStripSeparator"
        toolStripSeparator.Size = New Size(143, 6)
        ' 
        ' SaveToolStripMenuItem
        ' 
        SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), Image)
        SaveToolStripMenuItem.ImageTransparentColor = Color.Magenta
        SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        SaveToolStripMenuItem.ShortcutKeys = CType((Keys.Control Or Keys.S), Keys)
        SaveToolStripMenuItem.Size = New Size(146, 22)
        SaveToolStripMenuItem.Text = "&Save"
        ' 
        ' SaveAsToolStripMenuItem
        ' 
        SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        SaveAsToolStripMenuItem.Size = New Size(146, 22)
        SaveAsToolStripMenuItem.Text = "Save &As"
        ' 
        ' toolStripSeparator1
        ' 
        toolStripSeparator1.Name = "toolStripSeparator1"
        toolStripSeparator1.Size = New Size(143, 6)
        toolStripSeparator1.Visible = False
        ' 
        ' PrintToolStripMenuItem
        ' 
        PrintToolStripMenuItem.Image = CType(resources.GetObject("PrintToolStripMenuItem.Image"), Image)
        PrintToolStripMenuItem.ImageTransparentColor = Color.Magenta
        PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        PrintToolStripMenuItem.ShortcutKeys = CType((Keys.Control Or Keys.P), Keys)
        PrintToolStripMenuItem.Size = New Size(146, 22)
        PrintToolStripMenuItem.Text = "&Print"
        PrintToolStripMenuItem.Visible = False
        ' 
        ' PrintPreviewToolStripMenuItem
        ' 
        PrintPreviewToolStripMenuItem.Image = CType(resources.GetObject("PrintPreviewToolStripMenuItem.Image"), Image)
        PrintPreviewToolStripMenuItem.ImageTransparentColor = Color.Magenta
        PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        PrintPreviewToolStripMenuItem.Size = New Size(146, 22)
        PrintPreviewToolStripMenuItem.Text = "Print Pre&view"
        PrintPreviewToolStripMenuItem.Visible = False
        ' 
        ' ToolStripMenuItemRecentFiles
        ' 
        ToolStripMenuItemRecentFiles.Name = "ToolStripMenuItemRecentFiles"
        ToolStripMenuItemRecentFiles.Size = New Size(146, 22)
        ToolStripMenuItemRecentFiles.Text = "Recent Files"
        ' 
        ' toolStripSeparator2
        ' 
        toolStripSeparator2.Name = "toolStripSeparator2"
        toolStripSeparator2.Size = New Size(143, 6)
        ' 
        ' ExitToolStripMenuItem
        ' 
        ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        ExitToolStripMenuItem.Size = New Size(146, 22)
        ExitToolStripMenuItem.Text = "E&xit"
        ' 
        ' EditToolStripMenuItem
        ' 
        EditToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {UndoToolStripMenuItem, RedoToolStripMenuItem, toolStripSeparator3, CutToolStripMenuItem, CopyToolStripMenuItem, PasteToolStripMenuItem, toolStripSeparator4, SelectAllToolStripMenuItem})
        EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        EditToolStripMenuItem.Size = New Size(39, 20)
        EditToolStripMenuItem.Text = "&Edit"
        EditToolStripMenuItem.Visible = False
        ' 
        ' UndoToolStripMenuItem
        ' 
        UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        UndoToolStripMenuItem.ShortcutKeys = CType((Keys.Control Or Keys.Z), Keys)
        UndoToolStripMenuItem.Size = New Size(144, 22)
        UndoToolStripMenuItem.Text = "&Undo"
        ' 
        ' RedoToolStripMenuItem
        ' 
        RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        RedoToolStripMenuItem.ShortcutKeys = CType((Keys.Control Or Keys.Y), Keys)
        RedoToolStripMenuItem.Size = New Size(144, 22)
        RedoToolStripMenuItem.Text = "&Redo"
        ' 
        ' toolStripSeparator3
        ' 
        toolStripSeparator3.Name = "toolStripSeparator3"
        toolStripSeparator3.Size = New Size(141, 6)
        ' 
        ' CutToolStripMenuItem
        ' 
        CutToolStripMenuItem.Image = CType(resources.GetObject("CutToolStripMenuItem.Image"), Image)
        CutToolStripMenuItem.ImageTransparentColor = Color.Magenta
        CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        CutToolStripMenuItem.ShortcutKeys = CType((Keys.Control Or Keys.X), Keys)
        CutToolStripMenuItem.Size = New Size(144, 22)
        CutToolStripMenuItem.Text = "Cu&t"
        ' 
        ' CopyToolStripMenuItem
        ' 
        CopyToolStripMenuItem.Image = CType(resources.GetObject("CopyToolStripMenuItem.Image"), Image)
        CopyToolStripMenuItem.ImageTransparentColor = Color.Magenta
        CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        CopyToolStripMenuItem.ShortcutKeys = CType((Keys.Control Or Keys.C), Keys)
        CopyToolStripMenuItem.Size = New Size(144, 22)
        CopyToolStripMenuItem.Text = "&Copy"
        ' 
        ' PasteToolStripMenuItem
        ' 
        PasteToolStripMenuItem.Image = CType(resources.GetObject("PasteToolStripMenuItem.Image"), Image)
        PasteToolStripMenuItem.ImageTransparentColor = Color.Magenta
        PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        PasteToolStripMenuItem.ShortcutKeys = CType((Keys.Control Or Keys.V), Keys)
        PasteToolStripMenuItem.Size = New Size(144, 22)
        PasteToolStripMenuItem.Text = "&Paste"
        ' 
        ' toolStripSeparator4
        ' 
        toolStripSeparator4.Name = "toolStripSeparator4"
        toolStripSeparator4.Size = New Size(141, 6)
        ' 
        ' SelectAllToolStripMenuItem
        ' 
        SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        SelectAllToolStripMenuItem.Size = New Size(144, 22)
        SelectAllToolStripMenuItem.Text = "Select &All"
        ' 
        ' ToolsToolStripMenuItem
        ' 
        ToolsToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {CustomizeToolStripMenuItem, OptionsToolStripMenuItem})
        ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        ToolsToolStripMenuItem.Size = New Size(46, 20)
        ToolsToolStripMenuItem.Text = "&Tools"
        ToolsToolStripMenuItem.Visible = False
        ' 
        ' CustomizeToolStripMenuItem
        ' 
        CustomizeToolStripMenuItem.Name = "CustomizeToolStripMenuItem"
        CustomizeToolStripMenuItem.Size = New Size(130, 22)
        CustomizeToolStripMenuItem.Text = "&Customize"
        ' 
        ' OptionsToolStripMenuItem
        ' 
        OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        OptionsToolStripMenuItem.Size = New Size(130, 22)
        OptionsToolStripMenuItem.Text = "&Options"
        ' 
        ' ToolStripTextBoxPayItemSearch
        ' 
        ToolStripTextBoxPayItemSearch.AcceptsTab = True
        ToolStripTextBoxPayItemSearch.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        ToolStripTextBoxPayItemSearch.AutoCompleteSource = AutoCompleteSource.CustomSource
        ToolStripTextBoxPayItemSearch.BorderStyle = BorderStyle.None
        ToolStripTextBoxPayItemSearch.Enabled = False
        ToolStripTextBoxPayItemSearch.Font = New Font("Segoe UI", 9F)
        ToolStripTextBoxPayItemSearch.Name = "ToolStripTextBoxPayItemSearch"
        ToolStripTextBoxPayItemSearch.Size = New Size(85, 20)
        ToolStripTextBoxPayItemSearch.Text = "0000000000"
        ToolStripTextBoxPayItemSearch.ToolTipText = "Enter pay item to find"
        ' 
        ' HelpToolStripMenuItem
        ' 
        HelpToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {ContentsToolStripMenuItem, IndexToolStripMenuItem, SearchToolStripMenuItem, toolStripSeparator5, AboutToolStripMenuItem})
        HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        HelpToolStripMenuItem.Size = New Size(44, 20)
        HelpToolStripMenuItem.Text = "&Help"
        ' 
        ' ContentsToolStripMenuItem
        ' 
        ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        ContentsToolStripMenuItem.Size = New Size(122, 22)
        ContentsToolStripMenuItem.Text = "&Contents"
        ContentsToolStripMenuItem.Visible = False
        ' 
        ' IndexToolStripMenuItem
        ' 
        IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        IndexToolStripMenuItem.Size = New Size(122, 22)
        IndexToolStripMenuItem.Text = "&Index"
        IndexToolStripMenuItem.Visible = False
        ' 
        ' SearchToolStripMenuItem
        ' 
        SearchToolStripMenuItem.Name = "SearchToolStripMenuItem"
        SearchToolStripMenuItem.Size = New Size(122, 22)
        SearchToolStripMenuItem.Text = "&Search"
        SearchToolStripMenuItem.Visible = False
        ' 
        ' toolStripSeparator5
        ' 
        toolStripSeparator5.Name = "toolStripSeparator5"
        toolStripSeparator5.Size = New Size(119, 6)
        toolStripSeparator5.Visible = False
        ' 
        ' AboutToolStripMenuItem
        ' 
        AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        AboutToolStripMenuItem.Size = New Size(122, 22)
        AboutToolStripMenuItem.Text = "&About..."
        ' 
        ' ToolStripMenuItemSearch
        ' 
        ToolStripMenuItemSearch.AutoToolTip = True
        ToolStripMenuItemSearch.DisplayStyle = ToolStripItemDisplayStyle.Image
        ToolStripMenuItemSearch.Enabled = False
        ToolStripMenuItemSearch.Image = My.Resources.Resources.Search
        ToolStripMenuItemSearch.Name = "ToolStripMenuItemSearch"
        ToolStripMenuItemSearch.Size = New Size(28, 20)
        ToolStripMenuItemSearch.Text = "ToolStripMenuItem1"
        ToolStripMenuItemSearch.ToolTipText = "Find Pay item in database"
        ToolStripMenuItemSearch.Visible = False
        ' 
        ' TabControlMain
        ' 
        TabControlMain.Controls.Add(TabPageEntityManagerDB)
        TabControlMain.Dock = DockStyle.Fill
        TabControlMain.Location = New Point(0, 24)
        TabControlMain.Name = "TabControlMain"
        TabControlMain.SelectedIndex = 0
        TabControlMain.Size = New Size(1180, 497)
        TabControlMain.TabIndex = 4
        ' 
        ' TabPageEntityManagerDB
        ' 
        TabPageEntityManagerDB.Controls.Add(SplitContainer1)
        TabPageEntityManagerDB.Location = New Point(4, 22)
        TabPageEntityManagerDB.Name = "TabPageEntityManagerDB"
        TabPageEntityManagerDB.Padding = New Padding(3)
        TabPageEntityManagerDB.Size = New Size(1172, 471)
        TabPageEntityManagerDB.TabIndex = 1
        TabPageEntityManagerDB.Text = "Pay Item List"
        TabPageEntityManagerDB.UseVisualStyleBackColor = True
        ' 
        ' SplitContainer1
        ' 
        SplitContainer1.Dock = DockStyle.Fill
        SplitContainer1.Location = New Point(3, 3)
        SplitContainer1.Name = "SplitContainer1"
        ' 
        ' SplitContainer1.Panel1
        ' 
        SplitContainer1.Panel1.Controls.Add(TreeViewCategories)
        ' 
        ' SplitContainer1.Panel2
        ' 
        SplitContainer1.Panel2.Controls.Add(ListViewPayItemsEMX)
        SplitContainer1.Size = New Size(1166, 465)
        SplitContainer1.SplitterDistance = 234
        SplitContainer1.TabIndex = 1
        ' 
        ' TreeViewCategories
        ' 
        TreeViewCategories.Dock = DockStyle.Fill
        TreeViewCategories.ForeColor = Color.DarkGreen
        TreeViewCategories.FullRowSelect = True
        TreeViewCategories.HideSelection = False
        TreeViewCategories.ImageIndex = 0
        TreeViewCategories.ImageList = ImageListEntity
        TreeViewCategories.Location = New Point(0, 0)
        TreeViewCategories.Name = "TreeViewCategories"
        TreeViewCategories.SelectedImageIndex = 0
        TreeViewCategories.ShowLines = False
        TreeViewCategories.Size = New Size(234, 465)
        TreeViewCategories.TabIndex = 0
        ' 
        ' ImageListEntity
        ' 
        ImageListEntity.ImageStream = CType(resources.GetObject("ImageListEntity.ImageStream"), ImageListStreamer)
        ImageListEntity.TransparentColor = Color.Transparent
        ImageListEntity.Images.SetKeyName(0, "Truck.png")
        ImageListEntity.Images.SetKeyName(1, "Truck.png")
        ImageListEntity.Images.SetKeyName(2, "PaintBrush.png")
        ImageListEntity.Images.SetKeyName(3, "Options.png")
        ImageListEntity.Images.SetKeyName(4, "Calculator.png")
        ImageListEntity.Images.SetKeyName(5, "CalculatorChecked.png")
        ImageListEntity.Images.SetKeyName(6, "FolderClosed.png")
        ImageListEntity.Images.SetKeyName(7, "FolderOpened.png")
        ' 
        ' ListViewPayItemsEMX
        ' 
        ListViewPayItemsEMX.Columns.AddRange(New ColumnHeader() {ColumnHeaderPayItem, ColumnHeaderDescription, ColumnHeaderLayer, ColumnHeaderBlock, ColumnHeaderBlockLibrary, ColumnHeaderComputeMethod})
        ListViewPayItemsEMX.ContextMenuStrip = ContextMenuStripListviewPayitemsEMX
        ListViewPayItemsEMX.Dock = DockStyle.Fill
        ListViewPayItemsEMX.ForeColor = Color.DarkGreen
        ListViewPayItemsEMX.FullRowSelect = True
        ListViewPayItemsEMX.GridLines = True
        ListViewPayItemsEMX.HideSelection = False
        ListViewPayItemsEMX.Location = New Point(0, 0)
        ListViewPayItemsEMX.Name = "ListViewPayItemsEMX"
        ListViewPayItemsEMX.Size = New Size(928, 465)
        ListViewPayItemsEMX.SmallImageList = ImageListEntity
        ListViewPayItemsEMX.TabIndex = 0
        ListViewPayItemsEMX.UseCompatibleStateImageBehavior = False
        ListViewPayItemsEMX.View = View.Details
        ' 
        ' ColumnHeaderPayItem
        ' 
        ColumnHeaderPayItem.Text = "Pay Item"
        ColumnHeaderPayItem.Width = 110
        ' 
        ' ColumnHeaderDescription
        ' 
        ColumnHeaderDescription.Text = "Description"
        ColumnHeaderDescription.Width = 275
        ' 
        ' ColumnHeaderLayer
        ' 
        ColumnHeaderLayer.Text = "Layer"
        ColumnHeaderLayer.Width = 100
        ' 
        ' ColumnHeaderBlock
        ' 
        ColumnHeaderBlock.Text = "Block"
        ColumnHeaderBlock.Width = 100
        ' 
        ' ColumnHeaderBlockLibrary
        ' 
        ColumnHeaderBlockLibrary.Text = "Block Libary"
        ColumnHeaderBlockLibrary.Width = 140
        ' 
        ' ColumnHeaderComputeMethod
        ' 
        ColumnHeaderComputeMethod.Text = "Compute Method"
        ColumnHeaderComputeMethod.Width = 300
        ' 
        ' ContextMenuStripListviewPayitemsEMX
        ' 
        ContextMenuStripListviewPayitemsEMX.Items.AddRange(New ToolStripItem() {ToolStripMenuItemEditAddEMX, ToolStripSeparator6, ToolStripMenuItemRemoveEMX})
        ContextMenuStripListviewPayitemsEMX.Name = "ContextMenuStripListviewPayitems"
        ContextMenuStripListviewPayitemsEMX.Size = New Size(122, 54)
        ' 
        ' ToolStripMenuItemEditAddEMX
        ' 
        ToolStripMenuItemEditAddEMX.Name = "ToolStripMenuItemEditAddEMX"
        ToolStripMenuItemEditAddEMX.Size = New Size(121, 22)
        ToolStripMenuItemEditAddEMX.Text = "&Edit/Add"
        ' 
        ' ToolStripSeparator6
        ' 
        ToolStripSeparator6.Name = "ToolStripSeparator6"
        ToolStripSeparator6.Size = New Size(118, 6)
        ' 
        ' ToolStripMenuItemRemoveEMX
        ' 
        ToolStripMenuItemRemoveEMX.Name = "ToolStripMenuItemRemoveEMX"
        ToolStripMenuItemRemoveEMX.Size = New Size(121, 22)
        ToolStripMenuItemRemoveEMX.Text = "&Remove"
        ' 
        ' OpenFileDialogEntityManagerDB
        ' 
        OpenFileDialogEntityManagerDB.DefaultExt = "xml"
        OpenFileDialogEntityManagerDB.FileName = "PayItemDB.xml"
        OpenFileDialogEntityManagerDB.Filter = "XML files|*.xml|All files|*.*"
        OpenFileDialogEntityManagerDB.Title = "Open Entity Manager Pay Items Database"
        ' 
        ' SaveFileDialogEMX
        ' 
        SaveFileDialogEMX.DefaultExt = "xml"
        SaveFileDialogEMX.FileName = "PayItemDB.xml"
        SaveFileDialogEMX.Filter = "XML files|*.xml|All files|*.*"
        SaveFileDialogEMX.Title = "Save Pay Items Database"
        ' 
        ' formMain
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1180, 543)
        Controls.Add(TabControlMain)
        Controls.Add(StatusStrip1)
        Controls.Add(MenuStrip1)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MainMenuStrip = MenuStrip1
        MinimumSize = New Size(655, 375)
        Name = "formMain"
        Text = "Entity Manager - Pay Items Database Editor"
        StatusStrip1.ResumeLayout(False)
        StatusStrip1.PerformLayout()
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        TabControlMain.ResumeLayout(False)
        TabPageEntityManagerDB.ResumeLayout(False)
        SplitContainer1.Panel1.ResumeLayout(False)
        SplitContainer1.Panel2.ResumeLayout(False)
        CType(SplitContainer1, ComponentModel.ISupportInitialize).EndInit()
        SplitContainer1.ResumeLayout(False)
        ContextMenuStripListviewPayitemsEMX.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator As ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator1 As ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PrintPreviewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RedoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As ToolStripSeparator
    Friend WithEvents CutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As ToolStripSeparator
    Friend WithEvents SelectAllToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CustomizeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SearchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TabControlMain As TabControl
    Friend WithEvents TabPageEntityManagerDB As TabPage
    Friend WithEvents ListViewPayItemsEMX As ListView
    Friend WithEvents ColumnHeaderPayItem As ColumnHeader
    Friend WithEvents ColumnHeaderDescription As ColumnHeader
    Friend WithEvents ColumnHeaderLayer As ColumnHeader
    Friend WithEvents ColumnHeaderBlock As ColumnHeader
    Friend WithEvents ColumnHeaderBlockLibrary As ColumnHeader
    Friend WithEvents ColumnHeaderComputeMethod As ColumnHeader
    Friend WithEvents OpenFileDialogEntityManagerDB As OpenFileDialog
    Friend WithEvents SaveFileDialogEMX As SaveFileDialog
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents TreeViewCategories As TreeView
    Friend WithEvents ImageListEntity As ImageList
    Friend WithEvents ContextMenuStripListviewPayitemsEMX As ContextMenuStrip
    Friend WithEvents ToolStripMenuItemEditAddEMX As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemRemoveEMX As ToolStripMenuItem
    Friend WithEvents ToolStripTextBoxPayItemSearch As ToolStripTextBox
    Friend WithEvents ToolStripMenuItemSearch As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemRecentFiles As ToolStripMenuItem
End Class

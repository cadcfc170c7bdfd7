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
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formMain))
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Length", "150.0000"}, -1)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Radius", "25.0000"}, -1)
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Angle", "10.0000"}, -1)
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"VPI Station", "250.0000"}, -1)
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"VPI Elevation", "950.0000"}, -1)
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Grade In")
        Dim ListViewItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Grade Out")
        Dim ListViewItem8 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("VPC Station")
        Dim ListViewItem9 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("VPC Elevation")
        Dim ListViewItem10 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("VPT Station")
        Dim ListViewItem11 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("VPT Elevation")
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
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReadmeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControlMain = New System.Windows.Forms.TabControl()
        Me.TabPagePlanView = New System.Windows.Forms.TabPage()
        Me.SplitContainerPlanView = New System.Windows.Forms.SplitContainer()
        Me.TreeViewPlan = New System.Windows.Forms.TreeView()
        Me.ContextMenuStripTreeView = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemHideShow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorZoom = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemCenterOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemZoomTo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSeperatorShowPoints = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemShowPoints = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageListTreeviews = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.RadioButtonWhiteContour = New System.Windows.Forms.RadioButton()
        Me.RadioButtonGrayscaleContour = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSpectrumContour = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.CheckBoxShowSlopeVectors = New System.Windows.Forms.CheckBox()
        Me.RadioButtonSlope = New System.Windows.Forms.RadioButton()
        Me.RadioButtonElevation = New System.Windows.Forms.RadioButton()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.CheckBoxFillPolygons = New System.Windows.Forms.CheckBox()
        Me.RadioButtonWhiteSurface = New System.Windows.Forms.RadioButton()
        Me.RadioButtonGrayscaleSurface = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSpectrumSurface = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GraphicsPlanePlanView = New LandXMLVisualizer.GraphicsPlane()
        Me.TabPageProvileView = New System.Windows.Forms.TabPage()
        Me.SplitContainerProfileView = New System.Windows.Forms.SplitContainer()
        Me.SplitContainerProfile = New System.Windows.Forms.SplitContainer()
        Me.TreeViewProfiles = New System.Windows.Forms.TreeView()
        Me.ListViewComponentData = New System.Windows.Forms.ListView()
        Me.ColumnHeaderComponent = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeaderValue = New System.Windows.Forms.ColumnHeader()
        Me.GraphicsPlaneProfileView = New LandXMLVisualizer.GraphicsPlane()
        Me.TabPageSectionView = New System.Windows.Forms.TabPage()
        Me.SplitContainerSectionView = New System.Windows.Forms.SplitContainer()
        Me.TreeViewSections = New System.Windows.Forms.TreeView()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.TreeViewSectionProfiles = New System.Windows.Forms.TreeView()
        Me.LabelSelectProfileAlignment = New System.Windows.Forms.Label()
        Me.CheckBoxSetElevation = New System.Windows.Forms.CheckBox()
        Me.CheckBoxZoomToDesign = New System.Windows.Forms.CheckBox()
        Me.TreeViewSectionProfilesHidden = New System.Windows.Forms.TreeView()
        Me.GraphicsPlaneSectionView = New LandXMLVisualizer.GraphicsPlane()
        Me.TabPageXSLTTransform = New System.Windows.Forms.TabPage()
        Me.SplitContainerXSLTTransform = New System.Windows.Forms.SplitContainer()
        Me.treeXsl = New System.Windows.Forms.TreeView()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.buttonRemove = New System.Windows.Forms.Button()
        Me.buttonAdd = New System.Windows.Forms.Button()
        Me.listBoxSettings = New System.Windows.Forms.ListBox()
        Me.panel2 = New System.Windows.Forms.Panel()
        Me.buttonSaveSettings = New System.Windows.Forms.Button()
        Me.buttonTransform = New System.Windows.Forms.Button()
        Me.TabPageLog = New System.Windows.Forms.TabPage()
        Me.ListViewLog = New System.Windows.Forms.ListView()
        Me.ColumnHeaderStatusMessages = New System.Windows.Forms.ColumnHeader()
        Me.OpenFileDialogLandXMLFile = New System.Windows.Forms.OpenFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.TabControlMain.SuspendLayout()
        Me.TabPagePlanView.SuspendLayout()
        CType(Me.SplitContainerPlanView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerPlanView.Panel1.SuspendLayout()
        Me.SplitContainerPlanView.Panel2.SuspendLayout()
        Me.SplitContainerPlanView.SuspendLayout()
        Me.ContextMenuStripTreeView.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TabPageProvileView.SuspendLayout()
        CType(Me.SplitContainerProfileView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerProfileView.Panel1.SuspendLayout()
        Me.SplitContainerProfileView.Panel2.SuspendLayout()
        Me.SplitContainerProfileView.SuspendLayout()
        CType(Me.SplitContainerProfile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerProfile.Panel1.SuspendLayout()
        Me.SplitContainerProfile.Panel2.SuspendLayout()
        Me.SplitContainerProfile.SuspendLayout()
        Me.TabPageSectionView.SuspendLayout()
        CType(Me.SplitContainerSectionView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerSectionView.Panel1.SuspendLayout()
        Me.SplitContainerSectionView.Panel2.SuspendLayout()
        Me.SplitContainerSectionView.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TabPageXSLTTransform.SuspendLayout()
        CType(Me.SplitContainerXSLTTransform, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerXSLTTransform.Panel1.SuspendLayout()
        Me.SplitContainerXSLTTransform.Panel2.SuspendLayout()
        Me.SplitContainerXSLTTransform.SuspendLayout()
        Me.panel1.SuspendLayout()
        Me.panel2.SuspendLayout()
        Me.TabPageLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.EditToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(692, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.toolStripSeparator, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.toolStripSeparator1, Me.PrintToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.toolStripSeparator2, Me.ExitToolStripMenuItem})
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
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.NewToolStripMenuItem.Text = "&New"
        Me.NewToolStripMenuItem.Visible = False
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.OpenToolStripMenuItem.Text = "&Open"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(149, 6)
        Me.toolStripSeparator.Visible = False
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Enabled = False
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SaveToolStripMenuItem.Text = "&Save"
        Me.SaveToolStripMenuItem.Visible = False
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save &As"
        Me.SaveAsToolStripMenuItem.Visible = False
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(149, 6)
        Me.toolStripSeparator1.Visible = False
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Image = CType(resources.GetObject("PrintToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.PrintToolStripMenuItem.Text = "&Print"
        Me.PrintToolStripMenuItem.Visible = False
        '
        'PrintPreviewToolStripMenuItem
        '
        Me.PrintPreviewToolStripMenuItem.Image = CType(resources.GetObject("PrintPreviewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintPreviewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.PrintPreviewToolStripMenuItem.Text = "Print Pre&view"
        Me.PrintPreviewToolStripMenuItem.Visible = False
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(149, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CustomizeToolStripMenuItem, Me.OptionsToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'CustomizeToolStripMenuItem
        '
        Me.CustomizeToolStripMenuItem.Name = "CustomizeToolStripMenuItem"
        Me.CustomizeToolStripMenuItem.Size = New System.Drawing.Size(127, 22)
        Me.CustomizeToolStripMenuItem.Text = "&Pen Styles"
        Me.CustomizeToolStripMenuItem.ToolTipText = "Customize Pen Styles"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(127, 22)
        Me.OptionsToolStripMenuItem.Text = "&Options"
        Me.OptionsToolStripMenuItem.Visible = False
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
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReadmeToolStripMenuItem, Me.LogFileToolStripMenuItem, Me.ContentsToolStripMenuItem, Me.IndexToolStripMenuItem, Me.SearchToolStripMenuItem, Me.toolStripSeparator5, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'ReadmeToolStripMenuItem
        '
        Me.ReadmeToolStripMenuItem.Name = "ReadmeToolStripMenuItem"
        Me.ReadmeToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ReadmeToolStripMenuItem.Text = "&Readme..."
        '
        'LogFileToolStripMenuItem
        '
        Me.LogFileToolStripMenuItem.Name = "LogFileToolStripMenuItem"
        Me.LogFileToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.LogFileToolStripMenuItem.Text = "&Log File..."
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ContentsToolStripMenuItem.Text = "&Contents"
        Me.ContentsToolStripMenuItem.Visible = False
        '
        'IndexToolStripMenuItem
        '
        Me.IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        Me.IndexToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.IndexToolStripMenuItem.Text = "&Index"
        Me.IndexToolStripMenuItem.Visible = False
        '
        'SearchToolStripMenuItem
        '
        Me.SearchToolStripMenuItem.Name = "SearchToolStripMenuItem"
        Me.SearchToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SearchToolStripMenuItem.Text = "&Search"
        Me.SearchToolStripMenuItem.Visible = False
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(149, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 419)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(692, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(39, 17)
        Me.ToolStripStatusLabel1.Text = "Ready"
        '
        'TabControlMain
        '
        Me.TabControlMain.Controls.Add(Me.TabPagePlanView)
        Me.TabControlMain.Controls.Add(Me.TabPageProvileView)
        Me.TabControlMain.Controls.Add(Me.TabPageSectionView)
        Me.TabControlMain.Controls.Add(Me.TabPageXSLTTransform)
        Me.TabControlMain.Controls.Add(Me.TabPageLog)
        Me.TabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlMain.Location = New System.Drawing.Point(0, 24)
        Me.TabControlMain.Name = "TabControlMain"
        Me.TabControlMain.SelectedIndex = 0
        Me.TabControlMain.Size = New System.Drawing.Size(692, 395)
        Me.TabControlMain.TabIndex = 3
        '
        'TabPagePlanView
        '
        Me.TabPagePlanView.Controls.Add(Me.SplitContainerPlanView)
        Me.TabPagePlanView.Location = New System.Drawing.Point(4, 22)
        Me.TabPagePlanView.Name = "TabPagePlanView"
        Me.TabPagePlanView.Size = New System.Drawing.Size(684, 369)
        Me.TabPagePlanView.TabIndex = 0
        Me.TabPagePlanView.Text = "Plan View"
        Me.TabPagePlanView.UseVisualStyleBackColor = True
        '
        'SplitContainerPlanView
        '
        Me.SplitContainerPlanView.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainerPlanView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerPlanView.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerPlanView.Name = "SplitContainerPlanView"
        '
        'SplitContainerPlanView.Panel1
        '
        Me.SplitContainerPlanView.Panel1.Controls.Add(Me.TreeViewPlan)
        Me.SplitContainerPlanView.Panel1.Controls.Add(Me.Panel3)
        '
        'SplitContainerPlanView.Panel2
        '
        Me.SplitContainerPlanView.Panel2.Controls.Add(Me.GraphicsPlanePlanView)
        Me.SplitContainerPlanView.Size = New System.Drawing.Size(684, 369)
        Me.SplitContainerPlanView.SplitterDistance = 184
        Me.SplitContainerPlanView.TabIndex = 0
        '
        'TreeViewPlan
        '
        Me.TreeViewPlan.ContextMenuStrip = Me.ContextMenuStripTreeView
        Me.TreeViewPlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewPlan.HideSelection = False
        Me.TreeViewPlan.ImageIndex = 0
        Me.TreeViewPlan.ImageList = Me.ImageListTreeviews
        Me.TreeViewPlan.Indent = 19
        Me.TreeViewPlan.ItemHeight = 16
        Me.TreeViewPlan.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewPlan.Name = "TreeViewPlan"
        Me.TreeViewPlan.SelectedImageIndex = 0
        Me.TreeViewPlan.Size = New System.Drawing.Size(184, 148)
        Me.TreeViewPlan.TabIndex = 1
        '
        'ContextMenuStripTreeView
        '
        Me.ContextMenuStripTreeView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemHideShow, Me.ToolStripSeparatorZoom, Me.ToolStripMenuItemCenterOn, Me.ToolStripMenuItemZoomTo, Me.ToolStripMenuItemSeperatorShowPoints, Me.ToolStripMenuItemShowPoints})
        Me.ContextMenuStripTreeView.Name = "ContextMenuStripTreeView"
        Me.ContextMenuStripTreeView.Size = New System.Drawing.Size(136, 104)
        '
        'ToolStripMenuItemHideShow
        '
        Me.ToolStripMenuItemHideShow.Name = "ToolStripMenuItemHideShow"
        Me.ToolStripMenuItemHideShow.Size = New System.Drawing.Size(135, 22)
        Me.ToolStripMenuItemHideShow.Text = "Hide"
        '
        'ToolStripSeparatorZoom
        '
        Me.ToolStripSeparatorZoom.Name = "ToolStripSeparatorZoom"
        Me.ToolStripSeparatorZoom.Size = New System.Drawing.Size(132, 6)
        '
        'ToolStripMenuItemCenterOn
        '
        Me.ToolStripMenuItemCenterOn.Name = "ToolStripMenuItemCenterOn"
        Me.ToolStripMenuItemCenterOn.Size = New System.Drawing.Size(135, 22)
        Me.ToolStripMenuItemCenterOn.Text = "Center On"
        '
        'ToolStripMenuItemZoomTo
        '
        Me.ToolStripMenuItemZoomTo.Name = "ToolStripMenuItemZoomTo"
        Me.ToolStripMenuItemZoomTo.Size = New System.Drawing.Size(135, 22)
        Me.ToolStripMenuItemZoomTo.Text = "Zoom To"
        '
        'ToolStripMenuItemSeperatorShowPoints
        '
        Me.ToolStripMenuItemSeperatorShowPoints.Name = "ToolStripMenuItemSeperatorShowPoints"
        Me.ToolStripMenuItemSeperatorShowPoints.Size = New System.Drawing.Size(132, 6)
        '
        'ToolStripMenuItemShowPoints
        '
        Me.ToolStripMenuItemShowPoints.Name = "ToolStripMenuItemShowPoints"
        Me.ToolStripMenuItemShowPoints.Size = New System.Drawing.Size(135, 22)
        Me.ToolStripMenuItemShowPoints.Text = "Hide Points"
        '
        'ImageListTreeviews
        '
        Me.ImageListTreeviews.ImageStream = CType(resources.GetObject("ImageListTreeviews.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListTreeviews.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListTreeviews.Images.SetKeyName(0, "LightOn.png")
        Me.ImageListTreeviews.Images.SetKeyName(1, "LightOn.png")
        Me.ImageListTreeviews.Images.SetKeyName(2, "LightOff.png")
        Me.ImageListTreeviews.Images.SetKeyName(3, "text.png")
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Panel7)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.Panel5)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 148)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(184, 221)
        Me.Panel3.TabIndex = 2
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.RadioButtonWhiteContour)
        Me.Panel7.Controls.Add(Me.RadioButtonGrayscaleContour)
        Me.Panel7.Controls.Add(Me.RadioButtonSpectrumContour)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel7.Location = New System.Drawing.Point(0, 140)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(89, 81)
        Me.Panel7.TabIndex = 8
        '
        'RadioButtonWhiteContour
        '
        Me.RadioButtonWhiteContour.AutoSize = True
        Me.RadioButtonWhiteContour.Location = New System.Drawing.Point(3, 49)
        Me.RadioButtonWhiteContour.Name = "RadioButtonWhiteContour"
        Me.RadioButtonWhiteContour.Size = New System.Drawing.Size(59, 17)
        Me.RadioButtonWhiteContour.TabIndex = 1
        Me.RadioButtonWhiteContour.Text = "Default"
        Me.RadioButtonWhiteContour.UseVisualStyleBackColor = True
        '
        'RadioButtonGrayscaleContour
        '
        Me.RadioButtonGrayscaleContour.AutoSize = True
        Me.RadioButtonGrayscaleContour.Location = New System.Drawing.Point(3, 28)
        Me.RadioButtonGrayscaleContour.Name = "RadioButtonGrayscaleContour"
        Me.RadioButtonGrayscaleContour.Size = New System.Drawing.Size(72, 17)
        Me.RadioButtonGrayscaleContour.TabIndex = 1
        Me.RadioButtonGrayscaleContour.Text = "Grayscale"
        Me.RadioButtonGrayscaleContour.UseVisualStyleBackColor = True
        '
        'RadioButtonSpectrumContour
        '
        Me.RadioButtonSpectrumContour.AutoSize = True
        Me.RadioButtonSpectrumContour.Checked = True
        Me.RadioButtonSpectrumContour.Location = New System.Drawing.Point(3, 7)
        Me.RadioButtonSpectrumContour.Name = "RadioButtonSpectrumContour"
        Me.RadioButtonSpectrumContour.Size = New System.Drawing.Size(70, 17)
        Me.RadioButtonSpectrumContour.TabIndex = 0
        Me.RadioButtonSpectrumContour.TabStop = True
        Me.RadioButtonSpectrumContour.Text = "Spectrum"
        Me.RadioButtonSpectrumContour.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(0, 117)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(184, 23)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Contour Shading"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.CheckBoxShowSlopeVectors)
        Me.Panel5.Controls.Add(Me.RadioButtonSlope)
        Me.Panel5.Controls.Add(Me.RadioButtonElevation)
        Me.Panel5.Controls.Add(Me.Panel6)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 23)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(184, 94)
        Me.Panel5.TabIndex = 6
        '
        'CheckBoxShowSlopeVectors
        '
        Me.CheckBoxShowSlopeVectors.AutoSize = True
        Me.CheckBoxShowSlopeVectors.Checked = True
        Me.CheckBoxShowSlopeVectors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowSlopeVectors.Location = New System.Drawing.Point(92, 70)
        Me.CheckBoxShowSlopeVectors.Name = "CheckBoxShowSlopeVectors"
        Me.CheckBoxShowSlopeVectors.Size = New System.Drawing.Size(92, 17)
        Me.CheckBoxShowSlopeVectors.TabIndex = 4
        Me.CheckBoxShowSlopeVectors.Text = "Show Vectors"
        Me.CheckBoxShowSlopeVectors.UseVisualStyleBackColor = True
        '
        'RadioButtonSlope
        '
        Me.RadioButtonSlope.AutoSize = True
        Me.RadioButtonSlope.Location = New System.Drawing.Point(92, 28)
        Me.RadioButtonSlope.Name = "RadioButtonSlope"
        Me.RadioButtonSlope.Size = New System.Drawing.Size(52, 17)
        Me.RadioButtonSlope.TabIndex = 7
        Me.RadioButtonSlope.Text = "Slope"
        Me.RadioButtonSlope.UseVisualStyleBackColor = True
        '
        'RadioButtonElevation
        '
        Me.RadioButtonElevation.AutoSize = True
        Me.RadioButtonElevation.Checked = True
        Me.RadioButtonElevation.Location = New System.Drawing.Point(92, 7)
        Me.RadioButtonElevation.Name = "RadioButtonElevation"
        Me.RadioButtonElevation.Size = New System.Drawing.Size(69, 17)
        Me.RadioButtonElevation.TabIndex = 6
        Me.RadioButtonElevation.TabStop = True
        Me.RadioButtonElevation.Text = "Elevation"
        Me.RadioButtonElevation.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.CheckBoxFillPolygons)
        Me.Panel6.Controls.Add(Me.RadioButtonWhiteSurface)
        Me.Panel6.Controls.Add(Me.RadioButtonGrayscaleSurface)
        Me.Panel6.Controls.Add(Me.RadioButtonSpectrumSurface)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(89, 94)
        Me.Panel6.TabIndex = 5
        '
        'CheckBoxFillPolygons
        '
        Me.CheckBoxFillPolygons.AutoSize = True
        Me.CheckBoxFillPolygons.Checked = True
        Me.CheckBoxFillPolygons.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxFillPolygons.Location = New System.Drawing.Point(3, 70)
        Me.CheckBoxFillPolygons.Name = "CheckBoxFillPolygons"
        Me.CheckBoxFillPolygons.Size = New System.Drawing.Size(84, 17)
        Me.CheckBoxFillPolygons.TabIndex = 4
        Me.CheckBoxFillPolygons.Text = "Fill Triangles"
        Me.CheckBoxFillPolygons.UseVisualStyleBackColor = True
        '
        'RadioButtonWhiteSurface
        '
        Me.RadioButtonWhiteSurface.AutoSize = True
        Me.RadioButtonWhiteSurface.Location = New System.Drawing.Point(3, 49)
        Me.RadioButtonWhiteSurface.Name = "RadioButtonWhiteSurface"
        Me.RadioButtonWhiteSurface.Size = New System.Drawing.Size(59, 17)
        Me.RadioButtonWhiteSurface.TabIndex = 1
        Me.RadioButtonWhiteSurface.Text = "Default"
        Me.RadioButtonWhiteSurface.UseVisualStyleBackColor = True
        '
        'RadioButtonGrayscaleSurface
        '
        Me.RadioButtonGrayscaleSurface.AutoSize = True
        Me.RadioButtonGrayscaleSurface.Location = New System.Drawing.Point(3, 28)
        Me.RadioButtonGrayscaleSurface.Name = "RadioButtonGrayscaleSurface"
        Me.RadioButtonGrayscaleSurface.Size = New System.Drawing.Size(72, 17)
        Me.RadioButtonGrayscaleSurface.TabIndex = 1
        Me.RadioButtonGrayscaleSurface.Text = "Grayscale"
        Me.RadioButtonGrayscaleSurface.UseVisualStyleBackColor = True
        '
        'RadioButtonSpectrumSurface
        '
        Me.RadioButtonSpectrumSurface.AutoSize = True
        Me.RadioButtonSpectrumSurface.Checked = True
        Me.RadioButtonSpectrumSurface.Location = New System.Drawing.Point(3, 7)
        Me.RadioButtonSpectrumSurface.Name = "RadioButtonSpectrumSurface"
        Me.RadioButtonSpectrumSurface.Size = New System.Drawing.Size(70, 17)
        Me.RadioButtonSpectrumSurface.TabIndex = 0
        Me.RadioButtonSpectrumSurface.TabStop = True
        Me.RadioButtonSpectrumSurface.Text = "Spectrum"
        Me.RadioButtonSpectrumSurface.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(184, 23)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Surface Shading"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GraphicsPlanePlanView
        '
        Me.GraphicsPlanePlanView.BackColor = System.Drawing.Color.Black
        Me.GraphicsPlanePlanView.CrossSectionObjects = CType(resources.GetObject("GraphicsPlanePlanView.CrossSectionObjects"), System.Collections.ArrayList)
        Me.GraphicsPlanePlanView.CurrentObjects = Nothing
        Me.GraphicsPlanePlanView.Cursor = System.Windows.Forms.Cursors.Cross
        Me.GraphicsPlanePlanView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GraphicsPlanePlanView.ForeColor = System.Drawing.Color.White
        Me.GraphicsPlanePlanView.Location = New System.Drawing.Point(0, 0)
        Me.GraphicsPlanePlanView.Name = "GraphicsPlanePlanView"
        Me.GraphicsPlanePlanView.SectionMode = False
        Me.GraphicsPlanePlanView.ShowGrid = False
        Me.GraphicsPlanePlanView.Size = New System.Drawing.Size(496, 369)
        Me.GraphicsPlanePlanView.TabIndex = 0
        Me.GraphicsPlanePlanView.ZoomMargin = 10.0R
        '
        'TabPageProvileView
        '
        Me.TabPageProvileView.Controls.Add(Me.SplitContainerProfileView)
        Me.TabPageProvileView.Location = New System.Drawing.Point(4, 22)
        Me.TabPageProvileView.Name = "TabPageProvileView"
        Me.TabPageProvileView.Size = New System.Drawing.Size(684, 369)
        Me.TabPageProvileView.TabIndex = 1
        Me.TabPageProvileView.Text = "Profile View"
        Me.TabPageProvileView.UseVisualStyleBackColor = True
        '
        'SplitContainerProfileView
        '
        Me.SplitContainerProfileView.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainerProfileView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerProfileView.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerProfileView.Name = "SplitContainerProfileView"
        '
        'SplitContainerProfileView.Panel1
        '
        Me.SplitContainerProfileView.Panel1.Controls.Add(Me.SplitContainerProfile)
        '
        'SplitContainerProfileView.Panel2
        '
        Me.SplitContainerProfileView.Panel2.Controls.Add(Me.GraphicsPlaneProfileView)
        Me.SplitContainerProfileView.Size = New System.Drawing.Size(684, 369)
        Me.SplitContainerProfileView.SplitterDistance = 184
        Me.SplitContainerProfileView.TabIndex = 0
        '
        'SplitContainerProfile
        '
        Me.SplitContainerProfile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerProfile.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerProfile.Name = "SplitContainerProfile"
        Me.SplitContainerProfile.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerProfile.Panel1
        '
        Me.SplitContainerProfile.Panel1.Controls.Add(Me.TreeViewProfiles)
        '
        'SplitContainerProfile.Panel2
        '
        Me.SplitContainerProfile.Panel2.Controls.Add(Me.ListViewComponentData)
        Me.SplitContainerProfile.Size = New System.Drawing.Size(184, 369)
        Me.SplitContainerProfile.SplitterDistance = 163
        Me.SplitContainerProfile.TabIndex = 3
        '
        'TreeViewProfiles
        '
        Me.TreeViewProfiles.ContextMenuStrip = Me.ContextMenuStripTreeView
        Me.TreeViewProfiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewProfiles.HideSelection = False
        Me.TreeViewProfiles.ImageIndex = 0
        Me.TreeViewProfiles.ImageList = Me.ImageListTreeviews
        Me.TreeViewProfiles.Indent = 19
        Me.TreeViewProfiles.ItemHeight = 16
        Me.TreeViewProfiles.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewProfiles.Name = "TreeViewProfiles"
        Me.TreeViewProfiles.SelectedImageIndex = 0
        Me.TreeViewProfiles.Size = New System.Drawing.Size(184, 163)
        Me.TreeViewProfiles.TabIndex = 1
        '
        'ListViewComponentData
        '
        Me.ListViewComponentData.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderComponent, Me.ColumnHeaderValue})
        Me.ListViewComponentData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewComponentData.FullRowSelect = True
        Me.ListViewComponentData.GridLines = True
        Me.ListViewComponentData.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewComponentData.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3, ListViewItem4, ListViewItem5, ListViewItem6, ListViewItem7, ListViewItem8, ListViewItem9, ListViewItem10, ListViewItem11})
        Me.ListViewComponentData.Location = New System.Drawing.Point(0, 0)
        Me.ListViewComponentData.Name = "ListViewComponentData"
        Me.ListViewComponentData.Size = New System.Drawing.Size(184, 202)
        Me.ListViewComponentData.TabIndex = 2
        Me.ListViewComponentData.UseCompatibleStateImageBehavior = False
        Me.ListViewComponentData.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderComponent
        '
        Me.ColumnHeaderComponent.Width = 90
        '
        'ColumnHeaderValue
        '
        Me.ColumnHeaderValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeaderValue.Width = 90
        '
        'GraphicsPlaneProfileView
        '
        Me.GraphicsPlaneProfileView.BackColor = System.Drawing.Color.Black
        Me.GraphicsPlaneProfileView.CrossSectionObjects = CType(resources.GetObject("GraphicsPlaneProfileView.CrossSectionObjects"), System.Collections.ArrayList)
        Me.GraphicsPlaneProfileView.CurrentObjects = Nothing
        Me.GraphicsPlaneProfileView.Cursor = System.Windows.Forms.Cursors.Cross
        Me.GraphicsPlaneProfileView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GraphicsPlaneProfileView.ForeColor = System.Drawing.Color.White
        Me.GraphicsPlaneProfileView.Location = New System.Drawing.Point(0, 0)
        Me.GraphicsPlaneProfileView.Name = "GraphicsPlaneProfileView"
        Me.GraphicsPlaneProfileView.SectionMode = True
        Me.GraphicsPlaneProfileView.ShowGrid = True
        Me.GraphicsPlaneProfileView.Size = New System.Drawing.Size(496, 369)
        Me.GraphicsPlaneProfileView.TabIndex = 0
        Me.GraphicsPlaneProfileView.ZoomMargin = 10.0R
        '
        'TabPageSectionView
        '
        Me.TabPageSectionView.Controls.Add(Me.SplitContainerSectionView)
        Me.TabPageSectionView.Location = New System.Drawing.Point(4, 22)
        Me.TabPageSectionView.Name = "TabPageSectionView"
        Me.TabPageSectionView.Size = New System.Drawing.Size(684, 369)
        Me.TabPageSectionView.TabIndex = 2
        Me.TabPageSectionView.Text = "Section View"
        Me.TabPageSectionView.UseVisualStyleBackColor = True
        '
        'SplitContainerSectionView
        '
        Me.SplitContainerSectionView.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainerSectionView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerSectionView.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerSectionView.Name = "SplitContainerSectionView"
        '
        'SplitContainerSectionView.Panel1
        '
        Me.SplitContainerSectionView.Panel1.Controls.Add(Me.TreeViewSections)
        Me.SplitContainerSectionView.Panel1.Controls.Add(Me.Panel4)
        '
        'SplitContainerSectionView.Panel2
        '
        Me.SplitContainerSectionView.Panel2.Controls.Add(Me.GraphicsPlaneSectionView)
        Me.SplitContainerSectionView.Size = New System.Drawing.Size(684, 369)
        Me.SplitContainerSectionView.SplitterDistance = 184
        Me.SplitContainerSectionView.TabIndex = 0
        '
        'TreeViewSections
        '
        Me.TreeViewSections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewSections.HideSelection = False
        Me.TreeViewSections.Indent = 19
        Me.TreeViewSections.ItemHeight = 16
        Me.TreeViewSections.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewSections.Name = "TreeViewSections"
        Me.TreeViewSections.Size = New System.Drawing.Size(184, 225)
        Me.TreeViewSections.TabIndex = 1
        '
        'Panel4
        '
        Me.Panel4.AutoScroll = True
        Me.Panel4.Controls.Add(Me.TreeViewSectionProfiles)
        Me.Panel4.Controls.Add(Me.LabelSelectProfileAlignment)
        Me.Panel4.Controls.Add(Me.CheckBoxSetElevation)
        Me.Panel4.Controls.Add(Me.CheckBoxZoomToDesign)
        Me.Panel4.Controls.Add(Me.TreeViewSectionProfilesHidden)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(0, 225)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(184, 144)
        Me.Panel4.TabIndex = 3
        '
        'TreeViewSectionProfiles
        '
        Me.TreeViewSectionProfiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewSectionProfiles.HideSelection = False
        Me.TreeViewSectionProfiles.Indent = 19
        Me.TreeViewSectionProfiles.ItemHeight = 16
        Me.TreeViewSectionProfiles.Location = New System.Drawing.Point(0, 66)
        Me.TreeViewSectionProfiles.Name = "TreeViewSectionProfiles"
        Me.TreeViewSectionProfiles.Size = New System.Drawing.Size(184, 78)
        Me.TreeViewSectionProfiles.TabIndex = 5
        '
        'LabelSelectProfileAlignment
        '
        Me.LabelSelectProfileAlignment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelSelectProfileAlignment.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelSelectProfileAlignment.Location = New System.Drawing.Point(0, 46)
        Me.LabelSelectProfileAlignment.Name = "LabelSelectProfileAlignment"
        Me.LabelSelectProfileAlignment.Size = New System.Drawing.Size(184, 20)
        Me.LabelSelectProfileAlignment.TabIndex = 3
        Me.LabelSelectProfileAlignment.Text = "Select Appropriate Vertical Profile"
        Me.LabelSelectProfileAlignment.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CheckBoxSetElevation
        '
        Me.CheckBoxSetElevation.AutoSize = True
        Me.CheckBoxSetElevation.Checked = True
        Me.CheckBoxSetElevation.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxSetElevation.Dock = System.Windows.Forms.DockStyle.Top
        Me.CheckBoxSetElevation.Location = New System.Drawing.Point(0, 23)
        Me.CheckBoxSetElevation.Margin = New System.Windows.Forms.Padding(0)
        Me.CheckBoxSetElevation.Name = "CheckBoxSetElevation"
        Me.CheckBoxSetElevation.Padding = New System.Windows.Forms.Padding(3)
        Me.CheckBoxSetElevation.Size = New System.Drawing.Size(184, 23)
        Me.CheckBoxSetElevation.TabIndex = 7
        Me.CheckBoxSetElevation.Text = "Set CS Design Elevation"
        Me.CheckBoxSetElevation.UseVisualStyleBackColor = True
        '
        'CheckBoxZoomToDesign
        '
        Me.CheckBoxZoomToDesign.AutoSize = True
        Me.CheckBoxZoomToDesign.Checked = True
        Me.CheckBoxZoomToDesign.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxZoomToDesign.Dock = System.Windows.Forms.DockStyle.Top
        Me.CheckBoxZoomToDesign.Location = New System.Drawing.Point(0, 0)
        Me.CheckBoxZoomToDesign.Margin = New System.Windows.Forms.Padding(0)
        Me.CheckBoxZoomToDesign.Name = "CheckBoxZoomToDesign"
        Me.CheckBoxZoomToDesign.Padding = New System.Windows.Forms.Padding(3)
        Me.CheckBoxZoomToDesign.Size = New System.Drawing.Size(184, 23)
        Me.CheckBoxZoomToDesign.TabIndex = 6
        Me.CheckBoxZoomToDesign.Text = "Zoom to CS Design"
        Me.CheckBoxZoomToDesign.UseVisualStyleBackColor = True
        '
        'TreeViewSectionProfilesHidden
        '
        Me.TreeViewSectionProfilesHidden.HideSelection = False
        Me.TreeViewSectionProfilesHidden.Indent = 19
        Me.TreeViewSectionProfilesHidden.ItemHeight = 16
        Me.TreeViewSectionProfilesHidden.Location = New System.Drawing.Point(3, 58)
        Me.TreeViewSectionProfilesHidden.Name = "TreeViewSectionProfilesHidden"
        Me.TreeViewSectionProfilesHidden.Size = New System.Drawing.Size(69, 41)
        Me.TreeViewSectionProfilesHidden.TabIndex = 4
        '
        'GraphicsPlaneSectionView
        '
        Me.GraphicsPlaneSectionView.BackColor = System.Drawing.Color.Black
        Me.GraphicsPlaneSectionView.CrossSectionObjects = CType(resources.GetObject("GraphicsPlaneSectionView.CrossSectionObjects"), System.Collections.ArrayList)
        Me.GraphicsPlaneSectionView.CurrentObjects = Nothing
        Me.GraphicsPlaneSectionView.Cursor = System.Windows.Forms.Cursors.Cross
        Me.GraphicsPlaneSectionView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GraphicsPlaneSectionView.ForeColor = System.Drawing.Color.White
        Me.GraphicsPlaneSectionView.Location = New System.Drawing.Point(0, 0)
        Me.GraphicsPlaneSectionView.Name = "GraphicsPlaneSectionView"
        Me.GraphicsPlaneSectionView.SectionMode = True
        Me.GraphicsPlaneSectionView.ShowGrid = True
        Me.GraphicsPlaneSectionView.Size = New System.Drawing.Size(496, 369)
        Me.GraphicsPlaneSectionView.TabIndex = 0
        Me.GraphicsPlaneSectionView.ZoomMargin = 10.0R
        '
        'TabPageXSLTTransform
        '
        Me.TabPageXSLTTransform.Controls.Add(Me.SplitContainerXSLTTransform)
        Me.TabPageXSLTTransform.Location = New System.Drawing.Point(4, 22)
        Me.TabPageXSLTTransform.Name = "TabPageXSLTTransform"
        Me.TabPageXSLTTransform.Size = New System.Drawing.Size(684, 369)
        Me.TabPageXSLTTransform.TabIndex = 3
        Me.TabPageXSLTTransform.Text = "XSLT Transform"
        Me.TabPageXSLTTransform.UseVisualStyleBackColor = True
        '
        'SplitContainerXSLTTransform
        '
        Me.SplitContainerXSLTTransform.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainerXSLTTransform.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerXSLTTransform.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerXSLTTransform.Name = "SplitContainerXSLTTransform"
        '
        'SplitContainerXSLTTransform.Panel1
        '
        Me.SplitContainerXSLTTransform.Panel1.Controls.Add(Me.treeXsl)
        Me.SplitContainerXSLTTransform.Panel1.Controls.Add(Me.panel1)
        '
        'SplitContainerXSLTTransform.Panel2
        '
        Me.SplitContainerXSLTTransform.Panel2.Controls.Add(Me.listBoxSettings)
        Me.SplitContainerXSLTTransform.Panel2.Controls.Add(Me.panel2)
        Me.SplitContainerXSLTTransform.Size = New System.Drawing.Size(684, 369)
        Me.SplitContainerXSLTTransform.SplitterDistance = 227
        Me.SplitContainerXSLTTransform.TabIndex = 0
        '
        'treeXsl
        '
        Me.treeXsl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeXsl.Indent = 19
        Me.treeXsl.ItemHeight = 16
        Me.treeXsl.Location = New System.Drawing.Point(0, 0)
        Me.treeXsl.Name = "treeXsl"
        Me.treeXsl.Size = New System.Drawing.Size(227, 337)
        Me.treeXsl.TabIndex = 1
        '
        'panel1
        '
        Me.panel1.BackColor = System.Drawing.SystemColors.Control
        Me.panel1.Controls.Add(Me.buttonRemove)
        Me.panel1.Controls.Add(Me.buttonAdd)
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panel1.Location = New System.Drawing.Point(0, 337)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(227, 32)
        Me.panel1.TabIndex = 2
        '
        'buttonRemove
        '
        Me.buttonRemove.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.buttonRemove.Location = New System.Drawing.Point(121, 6)
        Me.buttonRemove.Name = "buttonRemove"
        Me.buttonRemove.Size = New System.Drawing.Size(75, 23)
        Me.buttonRemove.TabIndex = 1
        Me.buttonRemove.Text = "Remove"
        '
        'buttonAdd
        '
        Me.buttonAdd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.buttonAdd.Location = New System.Drawing.Point(28, 6)
        Me.buttonAdd.Name = "buttonAdd"
        Me.buttonAdd.Size = New System.Drawing.Size(75, 23)
        Me.buttonAdd.TabIndex = 0
        Me.buttonAdd.Text = "Add"
        '
        'listBoxSettings
        '
        Me.listBoxSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listBoxSettings.IntegralHeight = False
        Me.listBoxSettings.Location = New System.Drawing.Point(0, 0)
        Me.listBoxSettings.MultiColumn = True
        Me.listBoxSettings.Name = "listBoxSettings"
        Me.listBoxSettings.Size = New System.Drawing.Size(453, 337)
        Me.listBoxSettings.TabIndex = 2
        '
        'panel2
        '
        Me.panel2.BackColor = System.Drawing.SystemColors.Control
        Me.panel2.Controls.Add(Me.buttonSaveSettings)
        Me.panel2.Controls.Add(Me.buttonTransform)
        Me.panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panel2.Location = New System.Drawing.Point(0, 337)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New System.Drawing.Size(453, 32)
        Me.panel2.TabIndex = 1
        '
        'buttonSaveSettings
        '
        Me.buttonSaveSettings.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.buttonSaveSettings.Location = New System.Drawing.Point(18, 6)
        Me.buttonSaveSettings.Name = "buttonSaveSettings"
        Me.buttonSaveSettings.Size = New System.Drawing.Size(90, 23)
        Me.buttonSaveSettings.TabIndex = 1
        Me.buttonSaveSettings.Text = "Save Settings"
        '
        'buttonTransform
        '
        Me.buttonTransform.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.buttonTransform.Location = New System.Drawing.Point(125, 6)
        Me.buttonTransform.Name = "buttonTransform"
        Me.buttonTransform.Size = New System.Drawing.Size(75, 23)
        Me.buttonTransform.TabIndex = 0
        Me.buttonTransform.Text = "Transform"
        '
        'TabPageLog
        '
        Me.TabPageLog.Controls.Add(Me.ListViewLog)
        Me.TabPageLog.Location = New System.Drawing.Point(4, 22)
        Me.TabPageLog.Name = "TabPageLog"
        Me.TabPageLog.Size = New System.Drawing.Size(684, 369)
        Me.TabPageLog.TabIndex = 4
        Me.TabPageLog.Text = "Log"
        Me.TabPageLog.UseVisualStyleBackColor = True
        '
        'ListViewLog
        '
        Me.ListViewLog.AutoArrange = False
        Me.ListViewLog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListViewLog.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderStatusMessages})
        Me.ListViewLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewLog.FullRowSelect = True
        Me.ListViewLog.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewLog.Location = New System.Drawing.Point(0, 0)
        Me.ListViewLog.Name = "ListViewLog"
        Me.ListViewLog.Size = New System.Drawing.Size(684, 369)
        Me.ListViewLog.TabIndex = 9
        Me.ListViewLog.UseCompatibleStateImageBehavior = False
        Me.ListViewLog.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderStatusMessages
        '
        Me.ColumnHeaderStatusMessages.Text = ""
        Me.ColumnHeaderStatusMessages.Width = 1500
        '
        'OpenFileDialogLandXMLFile
        '
        Me.OpenFileDialogLandXMLFile.Filter = "LandXML Files [*.xml]|*.xml|All Files [*.*]|*.*"
        Me.OpenFileDialogLandXMLFile.Title = "Select LandXML File(s) to Visualize."
        '
        'formMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(692, 441)
        Me.Controls.Add(Me.TabControlMain)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(708, 480)
        Me.Name = "formMain"
        Me.Text = "LandXML Visualizer"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TabControlMain.ResumeLayout(False)
        Me.TabPagePlanView.ResumeLayout(False)
        Me.SplitContainerPlanView.Panel1.ResumeLayout(False)
        Me.SplitContainerPlanView.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerPlanView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerPlanView.ResumeLayout(False)
        Me.ContextMenuStripTreeView.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.TabPageProvileView.ResumeLayout(False)
        Me.SplitContainerProfileView.Panel1.ResumeLayout(False)
        Me.SplitContainerProfileView.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerProfileView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerProfileView.ResumeLayout(False)
        Me.SplitContainerProfile.Panel1.ResumeLayout(False)
        Me.SplitContainerProfile.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerProfile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerProfile.ResumeLayout(False)
        Me.TabPageSectionView.ResumeLayout(False)
        Me.SplitContainerSectionView.Panel1.ResumeLayout(False)
        Me.SplitContainerSectionView.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerSectionView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerSectionView.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.TabPageXSLTTransform.ResumeLayout(False)
        Me.SplitContainerXSLTTransform.Panel1.ResumeLayout(False)
        Me.SplitContainerXSLTTransform.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerXSLTTransform, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerXSLTTransform.ResumeLayout(False)
        Me.panel1.ResumeLayout(False)
        Me.panel2.ResumeLayout(False)
        Me.TabPageLog.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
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
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ReadmeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TabControlMain As System.Windows.Forms.TabControl
    Friend WithEvents TabPagePlanView As System.Windows.Forms.TabPage
    Friend WithEvents TabPageProvileView As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainerPlanView As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainerProfileView As System.Windows.Forms.SplitContainer
    Friend WithEvents TabPageSectionView As System.Windows.Forms.TabPage
    Friend WithEvents TabPageXSLTTransform As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainerXSLTTransform As System.Windows.Forms.SplitContainer
    Friend WithEvents ImageListTreeviews As System.Windows.Forms.ImageList
    Friend WithEvents GraphicsPlanePlanView As LandXMLVisualizer.GraphicsPlane
    Friend WithEvents GraphicsPlaneProfileView As LandXMLVisualizer.GraphicsPlane
    Friend WithEvents SplitContainerSectionView As System.Windows.Forms.SplitContainer
    Friend WithEvents GraphicsPlaneSectionView As LandXMLVisualizer.GraphicsPlane
    Private WithEvents panel1 As System.Windows.Forms.Panel
    Private WithEvents buttonRemove As System.Windows.Forms.Button
    Private WithEvents buttonAdd As System.Windows.Forms.Button
    Private WithEvents panel2 As System.Windows.Forms.Panel
    Private WithEvents buttonSaveSettings As System.Windows.Forms.Button
    Private WithEvents buttonTransform As System.Windows.Forms.Button
    Friend WithEvents LogFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPageLog As System.Windows.Forms.TabPage
    Friend WithEvents ListViewLog As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderStatusMessages As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OpenFileDialogLandXMLFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TreeViewPlan As System.Windows.Forms.TreeView
    Friend WithEvents TreeViewProfiles As System.Windows.Forms.TreeView
    Friend WithEvents TreeViewSections As System.Windows.Forms.TreeView
    Friend WithEvents treeXsl As System.Windows.Forms.TreeView
    Friend WithEvents listBoxSettings As System.Windows.Forms.ListBox
    Friend WithEvents ContextMenuStripTreeView As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemHideShow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListViewComponentData As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderComponent As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents SplitContainerProfile As System.Windows.Forms.SplitContainer
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents RadioButtonGrayscaleSurface As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSpectrumSurface As System.Windows.Forms.RadioButton
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents LabelSelectProfileAlignment As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItemZoomTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorZoom As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TreeViewSectionProfilesHidden As System.Windows.Forms.TreeView
    Friend WithEvents TreeViewSectionProfiles As System.Windows.Forms.TreeView
    Friend WithEvents CheckBoxZoomToDesign As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxSetElevation As System.Windows.Forms.CheckBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents RadioButtonSlope As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonElevation As System.Windows.Forms.RadioButton
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxFillPolygons As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowSlopeVectors As System.Windows.Forms.CheckBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents RadioButtonWhiteContour As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonGrayscaleContour As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSpectrumContour As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RadioButtonWhiteSurface As System.Windows.Forms.RadioButton
    Friend WithEvents ToolStripMenuItemCenterOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSeperatorShowPoints As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemShowPoints As System.Windows.Forms.ToolStripMenuItem

End Class

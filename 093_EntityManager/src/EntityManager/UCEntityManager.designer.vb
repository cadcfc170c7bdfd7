Namespace EntityManager
Partial Class UCEntityManager
	Inherits System.Windows.Forms.UserControl

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UCEntityManager))
		Me.OpenFileDialogPayitemsDatabase = New System.Windows.Forms.OpenFileDialog()
		Me.ContextMenuStripTreeViewPayitem = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.ToolStripMenuItemAddFavorites = New System.Windows.Forms.ToolStripMenuItem()
		Me.ExpandSelectedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.CollapseSelectedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.CollapseToComponentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
		Me.ExpandAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ImageListEntity = New System.Windows.Forms.ImageList(Me.components)
		Me.ContextMenuStripListViewPayitem = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.ToolStripMenuItemSelectedPayItemsListActive = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparatorSelectedPayItemsListisActive = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemPlacementMode = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemPlaceBlockGroup = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemPavementMarkingTool = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemSetLayerOnly = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparatorPlacement = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemAssignPayitem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemAssignPayitemToArea = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemRemovePayItemFromEntities = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparatorAssign = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemAddFavorites2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemSelect = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparatorAdd = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemAlternate = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparatorAlternate = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemInsert = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemEdit = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparatorExport = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemExport = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMain = New System.Windows.Forms.ToolStrip()
		Me.FavoritesToolStripDropDownButton = New System.Windows.Forms.ToolStripDropDownButton()
		Me.AddToFavoritesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.RemoveFromFavoritesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.SelectItemToRemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
		Me.OrganizeFavoritesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparatorBeginFavorites = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripTextBoxFilter = New System.Windows.Forms.ToolStripTextBox()
		Me.ToolStripButtonPayitemFilter = New System.Windows.Forms.ToolStripSplitButton()
		Me.ReapplyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ClearToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripTextBoxSearch = New System.Windows.Forms.ToolStripTextBox()
		Me.ToolStripButtonSearch = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripDraw = New System.Windows.Forms.ToolStrip()
		Me.ToolStripButtonDrawLine = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonDrawPolyline = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonDrawPolygon = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonDrawRectangle = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonDrawArc = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonDrawCircle = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonDrawEllipse = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonDrawEllipseArc = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonOffset = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonMLine = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonDrawSpline = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonInsertBlock = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
		Me.SplitContainerMainPayitemCategoriesAndListView = New System.Windows.Forms.SplitContainer()
		Me.TabControl1 = New System.Windows.Forms.TabControl()
		Me.TabPageCategories = New System.Windows.Forms.TabPage()
		Me.TreeViewPayitems = New System.Windows.Forms.TreeView()
		Me.TabPageXData = New System.Windows.Forms.TabPage()
		Me.ListViewProperties = New System.Windows.Forms.ListView()
		Me.ColumnHeaderName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ColumnHeaderValue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ContextMenuStripEntityPayItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.SelectPayItemsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ComboBoxRegAppNames = New System.Windows.Forms.ComboBox()
		Me.TabPageSelected = New System.Windows.Forms.TabPage()
		Me.ListViewSelectedPayitems = New System.Windows.Forms.ListView()
		Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ContextMenuStripSelectedPayItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.ToolStripMenuItemAppendsPayItems = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemReplacePayItems = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemMoveTop = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemMoveUp = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemMoveDown = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemRemovePayitem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ClearListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.CheckBoxDrawWithCheckedPayItems = New System.Windows.Forms.CheckBox()
		Me.TabPageAlignments = New System.Windows.Forms.TabPage()
		Me.TreeViewAlignments = New System.Windows.Forms.TreeView()
		Me.ImageListAlignments = New System.Windows.Forms.ImageList(Me.components)
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.LabelAlignmentSelection = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.ButtonRefreshAlignments = New System.Windows.Forms.Button()
		Me.ComboBoxAlignmentSelection = New System.Windows.Forms.ComboBox()
		Me.ButtonSelectAlignment = New System.Windows.Forms.Button()
		Me.TextBoxDatabasePath = New System.Windows.Forms.TextBox()
		Me.ToolStripContainer2 = New System.Windows.Forms.ToolStripContainer()
		Me.ListViewPayitems = New System.Windows.Forms.ListView()
		Me.ListViewFilteredPayitems = New System.Windows.Forms.ListView()
		Me.ToolStripSearch = New System.Windows.Forms.ToolStrip()
		Me.ToolStripDropDownButtonFile = New System.Windows.Forms.ToolStripDropDownButton()
		Me.ToolStripMenuItemOpenPayitemDatabase = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemSavePayitemDatabase = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemSaveAsPayitemDatabase = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemRecentFiles = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemExportPayitems = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemImportDefault = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripDropDownButtonView = New System.Windows.Forms.ToolStripDropDownButton()
		Me.ShowCategoriesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.HideCategoriesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
		Me.HorizontalViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ShowDraftingItemsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripButtonIdentifyPayitems = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripSeparatorID = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripButtonAppendsPayitems = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonReplacePayitems = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonFillRegion1 = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonRemovesPayitems = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonEditPayItems = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonMatchProp = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripSplitButtonLabelEntity = New System.Windows.Forms.ToolStripSplitButton()
		Me.ToolStripMenuItemIdentifyAreaFromLabel = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemIDAreaDelete = New System.Windows.Forms.ToolStripMenuItem()
		Me.FindAreaByIDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripDropDownButtonHighlightOptions = New System.Windows.Forms.ToolStripDropDownButton()
		Me.ToolStripMenuItemHighlightObjectsWithPayItems = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemHighlightObjectsWithoutPayItems = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemToggleHighlightorShow = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemClearHighlight = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemSelectEntities = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripDropDownButtonTools = New System.Windows.Forms.ToolStripDropDownButton()
		Me.ToolStripMenuItemShowLayerWarning = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemShowDrawingTools = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemShowToolstripsTooltips = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemShowObjectProperties = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemTestBlocks = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemTestLayers = New System.Windows.Forms.ToolStripMenuItem()
		Me.PayItemExceptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemVerifyEnvironment = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripMenuItemOptions = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItemDebug = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripDropDownButtonHelp = New System.Windows.Forms.ToolStripDropDownButton()
		Me.ReadmeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.LogFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ReferenceGuideToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
		Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripButtonShowProperties = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButtonAddToSelected = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
		Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
		Me.ContextMenuStripHelp = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.ToolTipsGeneral = New System.Windows.Forms.ToolTip(Me.components)
		Me.OpenFileDialogPayitemsCustomDatabase = New System.Windows.Forms.OpenFileDialog()
		Me.SaveFileDialogPayitemsCustomDatabase = New System.Windows.Forms.SaveFileDialog()
		Me.SaveFileDialogExportCSV = New System.Windows.Forms.SaveFileDialog()
		Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
		Me.PanelAttributesOn = New System.Windows.Forms.Panel()
		Me.SaveFileDialogExportPayitems = New System.Windows.Forms.SaveFileDialog()
		Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
		Me.ContextMenuStripTreeViewPayitem.SuspendLayout()
		Me.ContextMenuStripListViewPayitem.SuspendLayout()
		Me.ToolStripMain.SuspendLayout()
		Me.ToolStripDraw.SuspendLayout()
		Me.ToolStripContainer1.BottomToolStripPanel.SuspendLayout()
		Me.ToolStripContainer1.ContentPanel.SuspendLayout()
		Me.ToolStripContainer1.TopToolStripPanel.SuspendLayout()
		Me.ToolStripContainer1.SuspendLayout()
		CType(Me.SplitContainerMainPayitemCategoriesAndListView, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel1.SuspendLayout()
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel2.SuspendLayout()
		Me.SplitContainerMainPayitemCategoriesAndListView.SuspendLayout()
		Me.TabControl1.SuspendLayout()
		Me.TabPageCategories.SuspendLayout()
		Me.TabPageXData.SuspendLayout()
		Me.ContextMenuStripEntityPayItems.SuspendLayout()
		Me.TabPageSelected.SuspendLayout()
		Me.ContextMenuStripSelectedPayItems.SuspendLayout()
		Me.TabPageAlignments.SuspendLayout()
		Me.Panel1.SuspendLayout()
		Me.ToolStripContainer2.ContentPanel.SuspendLayout()
		Me.ToolStripContainer2.TopToolStripPanel.SuspendLayout()
		Me.ToolStripContainer2.SuspendLayout()
		Me.ToolStripSearch.SuspendLayout()
		Me.PanelAttributesOn.SuspendLayout()
		Me.SuspendLayout()
		'
		'OpenFileDialogPayitemsDatabase
		'
		Me.OpenFileDialogPayitemsDatabase.DefaultExt = "txt"
		Me.OpenFileDialogPayitemsDatabase.FileName = "PayitemsDB.txt"
		Me.OpenFileDialogPayitemsDatabase.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
		Me.OpenFileDialogPayitemsDatabase.Title = "Open Pay Items Database"
		'
		'ContextMenuStripTreeViewPayitem
		'
		Me.ContextMenuStripTreeViewPayitem.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemAddFavorites, Me.ExpandSelectedToolStripMenuItem, Me.CollapseSelectedToolStripMenuItem, Me.CollapseToComponentsToolStripMenuItem, Me.ToolStripMenuItem1, Me.ExpandAllToolStripMenuItem})
		Me.ContextMenuStripTreeViewPayitem.Name = "ContextMenuStripTreeViewEntity"
		Me.ContextMenuStripTreeViewPayitem.Size = New System.Drawing.Size(206, 120)
		'
		'ToolStripMenuItemAddFavorites
		'
		Me.ToolStripMenuItemAddFavorites.Name = "ToolStripMenuItemAddFavorites"
		Me.ToolStripMenuItemAddFavorites.Size = New System.Drawing.Size(205, 22)
		Me.ToolStripMenuItemAddFavorites.Text = "Add to Favorites"
		'
		'ExpandSelectedToolStripMenuItem
		'
		Me.ExpandSelectedToolStripMenuItem.Image = My.Resources.Resources.Expand
		Me.ExpandSelectedToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ExpandSelectedToolStripMenuItem.Name = "ExpandSelectedToolStripMenuItem"
		Me.ExpandSelectedToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
		Me.ExpandSelectedToolStripMenuItem.Text = "Expand Selected"
		'
		'CollapseSelectedToolStripMenuItem
		'
		Me.CollapseSelectedToolStripMenuItem.Image = My.Resources.Resources.Collapse
		Me.CollapseSelectedToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.CollapseSelectedToolStripMenuItem.Name = "CollapseSelectedToolStripMenuItem"
		Me.CollapseSelectedToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
		Me.CollapseSelectedToolStripMenuItem.Text = "Collapse Selected"
		'
		'CollapseToComponentsToolStripMenuItem
		'
		Me.CollapseToComponentsToolStripMenuItem.Name = "CollapseToComponentsToolStripMenuItem"
		Me.CollapseToComponentsToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
		Me.CollapseToComponentsToolStripMenuItem.Text = "Collapse to Components"
		'
		'ToolStripMenuItem1
		'
		Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
		Me.ToolStripMenuItem1.Size = New System.Drawing.Size(202, 6)
		'
		'ExpandAllToolStripMenuItem
		'
		Me.ExpandAllToolStripMenuItem.Name = "ExpandAllToolStripMenuItem"
		Me.ExpandAllToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
		Me.ExpandAllToolStripMenuItem.Text = "Expand All"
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
		'ContextMenuStripListViewPayitem
		'
		Me.ContextMenuStripListViewPayitem.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemSelectedPayItemsListActive, Me.ToolStripSeparatorSelectedPayItemsListisActive, Me.ToolStripMenuItemPlacementMode, Me.ToolStripMenuItemPlaceBlockGroup, Me.ToolStripMenuItemPavementMarkingTool, Me.ToolStripMenuItemSetLayerOnly, Me.ToolStripSeparatorPlacement, Me.ToolStripMenuItemAssignPayitem, Me.ToolStripMenuItemAssignPayitemToArea, Me.ToolStripMenuItemRemovePayItemFromEntities, Me.ToolStripSeparatorAssign, Me.ToolStripMenuItemAddFavorites2, Me.ToolStripMenuItemSelect, Me.ToolStripSeparatorAdd, Me.ToolStripMenuItemAlternate, Me.ToolStripSeparatorAlternate, Me.ToolStripMenuItemInsert, Me.ToolStripMenuItemEdit, Me.ToolStripSeparatorExport, Me.ToolStripMenuItemExport, Me.ToolStripMenuItemDelete})
		Me.ContextMenuStripListViewPayitem.Name = "ContextMenuStripListViewPayitem"
		Me.ContextMenuStripListViewPayitem.Size = New System.Drawing.Size(241, 370)
		'
		'ToolStripMenuItemSelectedPayItemsListActive
		'
		Me.ToolStripMenuItemSelectedPayItemsListActive.Name = "ToolStripMenuItemSelectedPayItemsListActive"
		Me.ToolStripMenuItemSelectedPayItemsListActive.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemSelectedPayItemsListActive.Text = "Selected Pay Items List is Active"
		'
		'ToolStripSeparatorSelectedPayItemsListisActive
		'
		Me.ToolStripSeparatorSelectedPayItemsListisActive.Name = "ToolStripSeparatorSelectedPayItemsListisActive"
		Me.ToolStripSeparatorSelectedPayItemsListisActive.Size = New System.Drawing.Size(237, 6)
		'
		'ToolStripMenuItemPlacementMode
		'
		Me.ToolStripMenuItemPlacementMode.Image = My.Resources.Resources.Line
		Me.ToolStripMenuItemPlacementMode.Name = "ToolStripMenuItemPlacementMode"
		Me.ToolStripMenuItemPlacementMode.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemPlacementMode.Text = "PlacementMode"
		Me.ToolStripMenuItemPlacementMode.ToolTipText = "Create design objects with selected pay item(s) data."
		'
		'ToolStripMenuItemPlaceBlockGroup
		'
		Me.ToolStripMenuItemPlaceBlockGroup.Image = My.Resources.Resources.InsertBlock
		Me.ToolStripMenuItemPlaceBlockGroup.Name = "ToolStripMenuItemPlaceBlockGroup"
		Me.ToolStripMenuItemPlaceBlockGroup.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemPlaceBlockGroup.Text = "Place Block &Group"
		Me.ToolStripMenuItemPlaceBlockGroup.ToolTipText = "Run Place Block Group tool."
		'
		'ToolStripMenuItemPavementMarkingTool
		'
		Me.ToolStripMenuItemPavementMarkingTool.Image = My.Resources.Resources.PavementMarking
		Me.ToolStripMenuItemPavementMarkingTool.Name = "ToolStripMenuItemPavementMarkingTool"
		Me.ToolStripMenuItemPavementMarkingTool.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemPavementMarkingTool.Text = "Place Pavement &Marking"
		Me.ToolStripMenuItemPavementMarkingTool.ToolTipText = "Run Place Pavement Marking tool."
		'
		'ToolStripMenuItemSetLayerOnly
		'
		Me.ToolStripMenuItemSetLayerOnly.Image = My.Resources.Resources.SetLayer
		Me.ToolStripMenuItemSetLayerOnly.Name = "ToolStripMenuItemSetLayerOnly"
		Me.ToolStripMenuItemSetLayerOnly.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemSetLayerOnly.Text = "Set Layer Only"
		'
		'ToolStripSeparatorPlacement
		'
		Me.ToolStripSeparatorPlacement.Name = "ToolStripSeparatorPlacement"
		Me.ToolStripSeparatorPlacement.Size = New System.Drawing.Size(237, 6)
		'
		'ToolStripMenuItemAssignPayitem
		'
		Me.ToolStripMenuItemAssignPayitem.Image = My.Resources.Resources.AssignPayitems
		Me.ToolStripMenuItemAssignPayitem.Name = "ToolStripMenuItemAssignPayitem"
		Me.ToolStripMenuItemAssignPayitem.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemAssignPayitem.Text = "Assign &Pay Item"
		Me.ToolStripMenuItemAssignPayitem.ToolTipText = "Assign selected pay item(s) or design data to object(s)."
		'
		'ToolStripMenuItemAssignPayitemToArea
		'
		Me.ToolStripMenuItemAssignPayitemToArea.Image = My.Resources.Resources.AssignArea
		Me.ToolStripMenuItemAssignPayitemToArea.Name = "ToolStripMenuItemAssignPayitemToArea"
		Me.ToolStripMenuItemAssignPayitemToArea.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemAssignPayitemToArea.Text = "Assign Pay Item to &Area"
		Me.ToolStripMenuItemAssignPayitemToArea.ToolTipText = "Fill closed region with hatch and attach selected pay item(s)."
		'
		'ToolStripMenuItemRemovePayItemFromEntities
		'
		Me.ToolStripMenuItemRemovePayItemFromEntities.Image = My.Resources.Resources.RemovePayitems
		Me.ToolStripMenuItemRemovePayItemFromEntities.Name = "ToolStripMenuItemRemovePayItemFromEntities"
		Me.ToolStripMenuItemRemovePayItemFromEntities.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemRemovePayItemFromEntities.Text = "&Remove Pay Item"
		Me.ToolStripMenuItemRemovePayItemFromEntities.ToolTipText = "Remove selected Pay Item from selected entities."
		'
		'ToolStripSeparatorAssign
		'
		Me.ToolStripSeparatorAssign.Name = "ToolStripSeparatorAssign"
		Me.ToolStripSeparatorAssign.Size = New System.Drawing.Size(237, 6)
		'
		'ToolStripMenuItemAddFavorites2
		'
		Me.ToolStripMenuItemAddFavorites2.Name = "ToolStripMenuItemAddFavorites2"
		Me.ToolStripMenuItemAddFavorites2.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemAddFavorites2.Text = "Add To &Favorites"
		Me.ToolStripMenuItemAddFavorites2.ToolTipText = "Add pay item(s) to Favorites list."
		'
		'ToolStripMenuItemSelect
		'
		Me.ToolStripMenuItemSelect.Name = "ToolStripMenuItemSelect"
		Me.ToolStripMenuItemSelect.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemSelect.Text = "Add To &Selected"
		Me.ToolStripMenuItemSelect.ToolTipText = "Add pay item(s) to Selected Payitems list."
		'
		'ToolStripSeparatorAdd
		'
		Me.ToolStripSeparatorAdd.Name = "ToolStripSeparatorAdd"
		Me.ToolStripSeparatorAdd.Size = New System.Drawing.Size(237, 6)
		'
		'ToolStripMenuItemAlternate
		'
		Me.ToolStripMenuItemAlternate.Image = My.Resources.Resources.Search
		Me.ToolStripMenuItemAlternate.Name = "ToolStripMenuItemAlternate"
		Me.ToolStripMenuItemAlternate.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemAlternate.Text = "Alternate &Category"
		Me.ToolStripMenuItemAlternate.ToolTipText = "Goto pay item found in alternate category."
		'
		'ToolStripSeparatorAlternate
		'
		Me.ToolStripSeparatorAlternate.Name = "ToolStripSeparatorAlternate"
		Me.ToolStripSeparatorAlternate.Size = New System.Drawing.Size(237, 6)
		'
		'ToolStripMenuItemInsert
		'
		Me.ToolStripMenuItemInsert.Name = "ToolStripMenuItemInsert"
		Me.ToolStripMenuItemInsert.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemInsert.Text = "&Insert Pay Item Data"
		Me.ToolStripMenuItemInsert.ToolTipText = "Copy/Insert new pay item record(s) into database."
		'
		'ToolStripMenuItemEdit
		'
		Me.ToolStripMenuItemEdit.Image = My.Resources.Resources.EditPayitems
		Me.ToolStripMenuItemEdit.Name = "ToolStripMenuItemEdit"
		Me.ToolStripMenuItemEdit.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemEdit.Text = "&Edit Pay Item Data"
		Me.ToolStripMenuItemEdit.ToolTipText = "Edit selected pay item data."
		'
		'ToolStripSeparatorExport
		'
		Me.ToolStripSeparatorExport.Name = "ToolStripSeparatorExport"
		Me.ToolStripSeparatorExport.Size = New System.Drawing.Size(237, 6)
		'
		'ToolStripMenuItemExport
		'
		Me.ToolStripMenuItemExport.Name = "ToolStripMenuItemExport"
		Me.ToolStripMenuItemExport.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemExport.Text = "E&xport"
		Me.ToolStripMenuItemExport.ToolTipText = "Export filtered list to file in CSV format."
		'
		'ToolStripMenuItemDelete
		'
		Me.ToolStripMenuItemDelete.Image = My.Resources.Resources.Delete
		Me.ToolStripMenuItemDelete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ToolStripMenuItemDelete.Name = "ToolStripMenuItemDelete"
		Me.ToolStripMenuItemDelete.Size = New System.Drawing.Size(240, 22)
		Me.ToolStripMenuItemDelete.Text = "&Delete"
		Me.ToolStripMenuItemDelete.ToolTipText = "Delete selected pay item(s)."
		'
		'ToolStripMain
		'
		Me.ToolStripMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
		Me.ToolStripMain.Dock = System.Windows.Forms.DockStyle.None
		Me.ToolStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FavoritesToolStripDropDownButton, Me.ToolStripSeparator11, Me.ToolStripTextBoxFilter, Me.ToolStripButtonPayitemFilter, Me.ToolStripTextBoxSearch, Me.ToolStripButtonSearch, Me.ToolStripSeparator12})
		Me.ToolStripMain.Location = New System.Drawing.Point(3, 0)
		Me.ToolStripMain.Name = "ToolStripMain"
		Me.ToolStripMain.Size = New System.Drawing.Size(362, 25)
		Me.ToolStripMain.TabIndex = 1
		Me.ToolStripMain.Text = "Main Toolbar"
		'
		'FavoritesToolStripDropDownButton
		'
		Me.FavoritesToolStripDropDownButton.AutoToolTip = False
		Me.FavoritesToolStripDropDownButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.FavoritesToolStripDropDownButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToFavoritesToolStripMenuItem, Me.RemoveFromFavoritesToolStripMenuItem, Me.ToolStripSeparator2, Me.OrganizeFavoritesToolStripMenuItem, Me.ToolStripSeparatorBeginFavorites})
		Me.FavoritesToolStripDropDownButton.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.FavoritesToolStripDropDownButton.Name = "FavoritesToolStripDropDownButton"
		Me.FavoritesToolStripDropDownButton.Size = New System.Drawing.Size(67, 22)
		Me.FavoritesToolStripDropDownButton.Text = "&Favorites"
		'
		'AddToFavoritesToolStripMenuItem
		'
		Me.AddToFavoritesToolStripMenuItem.Name = "AddToFavoritesToolStripMenuItem"
		Me.AddToFavoritesToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
		Me.AddToFavoritesToolStripMenuItem.Text = "&Add to Favorites"
		'
		'RemoveFromFavoritesToolStripMenuItem
		'
		Me.RemoveFromFavoritesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectItemToRemoveToolStripMenuItem, Me.ToolStripSeparator1})
		Me.RemoveFromFavoritesToolStripMenuItem.Image = My.Resources.Resources.Delete
		Me.RemoveFromFavoritesToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.RemoveFromFavoritesToolStripMenuItem.Name = "RemoveFromFavoritesToolStripMenuItem"
		Me.RemoveFromFavoritesToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
		Me.RemoveFromFavoritesToolStripMenuItem.Text = "&Remove from Favorites"
		'
		'SelectItemToRemoveToolStripMenuItem
		'
		Me.SelectItemToRemoveToolStripMenuItem.Name = "SelectItemToRemoveToolStripMenuItem"
		Me.SelectItemToRemoveToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
		Me.SelectItemToRemoveToolStripMenuItem.Text = "&Select Item to Remove"
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		Me.ToolStripSeparator1.Size = New System.Drawing.Size(189, 6)
		'
		'ToolStripSeparator2
		'
		Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
		Me.ToolStripSeparator2.Size = New System.Drawing.Size(193, 6)
		'
		'OrganizeFavoritesToolStripMenuItem
		'
		Me.OrganizeFavoritesToolStripMenuItem.Image = My.Resources.Resources.Organize
		Me.OrganizeFavoritesToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.OrganizeFavoritesToolStripMenuItem.Name = "OrganizeFavoritesToolStripMenuItem"
		Me.OrganizeFavoritesToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
		Me.OrganizeFavoritesToolStripMenuItem.Text = "&Organize Favorites..."
		'
		'ToolStripSeparatorBeginFavorites
		'
		Me.ToolStripSeparatorBeginFavorites.Name = "ToolStripSeparatorBeginFavorites"
		Me.ToolStripSeparatorBeginFavorites.Size = New System.Drawing.Size(193, 6)
		'
		'ToolStripSeparator11
		'
		Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
		Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 25)
		'
		'ToolStripTextBoxFilter
		'
		Me.ToolStripTextBoxFilter.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
		Me.ToolStripTextBoxFilter.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
		Me.ToolStripTextBoxFilter.AutoSize = False
		Me.ToolStripTextBoxFilter.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer))
		Me.ToolStripTextBoxFilter.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.ToolStripTextBoxFilter.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.ToolStripTextBoxFilter.Name = "ToolStripTextBoxFilter"
		Me.ToolStripTextBoxFilter.Size = New System.Drawing.Size(107, 25)
		Me.ToolStripTextBoxFilter.Text = "Text filter"
		Me.ToolStripTextBoxFilter.ToolTipText = "Text filter for pay items"
		'
		'ToolStripButtonPayitemFilter
		'
		Me.ToolStripButtonPayitemFilter.AutoToolTip = False
		Me.ToolStripButtonPayitemFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonPayitemFilter.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReapplyToolStripMenuItem, Me.ClearToolStripMenuItem})
		Me.ToolStripButtonPayitemFilter.Image = My.Resources.Resources.Filter
		Me.ToolStripButtonPayitemFilter.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonPayitemFilter.Name = "ToolStripButtonPayitemFilter"
		Me.ToolStripButtonPayitemFilter.Size = New System.Drawing.Size(32, 22)
		'
		'ReapplyToolStripMenuItem
		'
		Me.ReapplyToolStripMenuItem.Image = My.Resources.Resources.ReapplyFilter
		Me.ReapplyToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ReapplyToolStripMenuItem.Name = "ReapplyToolStripMenuItem"
		Me.ReapplyToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
		Me.ReapplyToolStripMenuItem.Text = "&Reapply"
		'
		'ClearToolStripMenuItem
		'
		Me.ClearToolStripMenuItem.Image = My.Resources.Resources.ClearFilter
		Me.ClearToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ClearToolStripMenuItem.Name = "ClearToolStripMenuItem"
		Me.ClearToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
		Me.ClearToolStripMenuItem.Text = "&Clear"
		'
		'ToolStripTextBoxSearch
		'
		Me.ToolStripTextBoxSearch.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
		Me.ToolStripTextBoxSearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
		Me.ToolStripTextBoxSearch.AutoSize = False
		Me.ToolStripTextBoxSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer))
		Me.ToolStripTextBoxSearch.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.ToolStripTextBoxSearch.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.ToolStripTextBoxSearch.Name = "ToolStripTextBoxSearch"
		Me.ToolStripTextBoxSearch.Size = New System.Drawing.Size(107, 25)
		Me.ToolStripTextBoxSearch.Text = "Pay item to find"
		Me.ToolStripTextBoxSearch.ToolTipText = "Enter pay item to find"
		'
		'ToolStripButtonSearch
		'
		Me.ToolStripButtonSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonSearch.Image = My.Resources.Resources.Search
		Me.ToolStripButtonSearch.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonSearch.Name = "ToolStripButtonSearch"
		Me.ToolStripButtonSearch.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonSearch.Text = "Search for next occurrence"
		'
		'ToolStripSeparator12
		'
		Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
		Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 25)
		Me.ToolStripSeparator12.Visible = False
		'
		'ToolStripDraw
		'
		Me.ToolStripDraw.AllowItemReorder = True
		Me.ToolStripDraw.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
		Me.ToolStripDraw.Dock = System.Windows.Forms.DockStyle.None
		Me.ToolStripDraw.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonDrawLine, Me.ToolStripButtonDrawPolyline, Me.ToolStripButtonDrawPolygon, Me.ToolStripButtonDrawRectangle, Me.ToolStripButtonDrawArc, Me.ToolStripButtonDrawCircle, Me.ToolStripButtonDrawEllipse, Me.ToolStripButtonDrawEllipseArc, Me.ToolStripButtonOffset, Me.ToolStripButtonMLine, Me.ToolStripButtonDrawSpline, Me.ToolStripButtonInsertBlock})
		Me.ToolStripDraw.Location = New System.Drawing.Point(3, 0)
		Me.ToolStripDraw.Name = "ToolStripDraw"
		Me.ToolStripDraw.Size = New System.Drawing.Size(319, 25)
		Me.ToolStripDraw.TabIndex = 2
		Me.ToolStripDraw.Text = "Draw under influence"
		'
		'ToolStripButtonDrawLine
		'
		Me.ToolStripButtonDrawLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonDrawLine.Image = My.Resources.Resources.Line
		Me.ToolStripButtonDrawLine.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonDrawLine.Name = "ToolStripButtonDrawLine"
		Me.ToolStripButtonDrawLine.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonDrawLine.Text = "Line"
		Me.ToolStripButtonDrawLine.ToolTipText = "Line - Creates straight line segments with selected pay item(s) symbology and dat" &
	"a."
		'
		'ToolStripButtonDrawPolyline
		'
		Me.ToolStripButtonDrawPolyline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonDrawPolyline.Image = My.Resources.Resources.Polyline
		Me.ToolStripButtonDrawPolyline.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonDrawPolyline.Name = "ToolStripButtonDrawPolyline"
		Me.ToolStripButtonDrawPolyline.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonDrawPolyline.Text = "Polyline"
		Me.ToolStripButtonDrawPolyline.ToolTipText = "Polyline - Creates a 2D polyline with selected pay item(s) symbology and data."
		'
		'ToolStripButtonDrawPolygon
		'
		Me.ToolStripButtonDrawPolygon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonDrawPolygon.Image = My.Resources.Resources.Polygon
		Me.ToolStripButtonDrawPolygon.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonDrawPolygon.Name = "ToolStripButtonDrawPolygon"
		Me.ToolStripButtonDrawPolygon.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonDrawPolygon.Text = "Polygon"
		Me.ToolStripButtonDrawPolygon.ToolTipText = "Polygon - Creates an equilateral closed polyline with selected pay item(s) symbol" &
	"ogy and data."
		'
		'ToolStripButtonDrawRectangle
		'
		Me.ToolStripButtonDrawRectangle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonDrawRectangle.Image = My.Resources.Resources.Rectangle
		Me.ToolStripButtonDrawRectangle.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonDrawRectangle.Name = "ToolStripButtonDrawRectangle"
		Me.ToolStripButtonDrawRectangle.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonDrawRectangle.Text = "Rectangle"
		Me.ToolStripButtonDrawRectangle.ToolTipText = "Rectangle - Creates a rectangular polyline with selected pay item(s) symbology and" &
	" data."
		'
		'ToolStripButtonDrawArc
		'
		Me.ToolStripButtonDrawArc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonDrawArc.Image = My.Resources.Resources.Arc
		Me.ToolStripButtonDrawArc.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonDrawArc.Name = "ToolStripButtonDrawArc"
		Me.ToolStripButtonDrawArc.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonDrawArc.Text = "Arc"
		Me.ToolStripButtonDrawArc.ToolTipText = "Arc - Creates an arc using three points with selected pay item(s) symbology and d" &
	"ata."
		'
		'ToolStripButtonDrawCircle
		'
		Me.ToolStripButtonDrawCircle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonDrawCircle.Image = My.Resources.Resources.Circle
		Me.ToolStripButtonDrawCircle.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonDrawCircle.Name = "ToolStripButtonDrawCircle"
		Me.ToolStripButtonDrawCircle.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonDrawCircle.Text = "Circle"
		Me.ToolStripButtonDrawCircle.ToolTipText = "Circle - Creates a circle using a center point and a radius with selected pay ite" &
	"m(s) symbology and data."
		'
		'ToolStripButtonDrawEllipse
		'
		Me.ToolStripButtonDrawEllipse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonDrawEllipse.Image = My.Resources.Resources.Ellipse
		Me.ToolStripButtonDrawEllipse.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonDrawEllipse.Name = "ToolStripButtonDrawEllipse"
		Me.ToolStripButtonDrawEllipse.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonDrawEllipse.Text = "Ellipse"
		Me.ToolStripButtonDrawEllipse.ToolTipText = "Ellipse - Creates an ellipse or an elliptical arc with selected pay item(s) symbo" &
	"logy and data."
		'
		'ToolStripButtonDrawEllipseArc
		'
		Me.ToolStripButtonDrawEllipseArc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonDrawEllipseArc.Image = My.Resources.Resources.Ellipsearc
		Me.ToolStripButtonDrawEllipseArc.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonDrawEllipseArc.Name = "ToolStripButtonDrawEllipseArc"
		Me.ToolStripButtonDrawEllipseArc.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonDrawEllipseArc.Text = "Ellipse Arc"
		Me.ToolStripButtonDrawEllipseArc.ToolTipText = "Ellipse Arc - Creates an elliptical arc with selected pay item(s) symbology and d" &
	"ata."
		'
		'ToolStripButtonOffset
		'
		Me.ToolStripButtonOffset.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonOffset.Image = My.Resources.Resources.Offset
		Me.ToolStripButtonOffset.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonOffset.Name = "ToolStripButtonOffset"
		Me.ToolStripButtonOffset.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonOffset.Text = "Offset"
		Me.ToolStripButtonOffset.ToolTipText = "Offset - Copies object(s), replaces symbology with selected pay item(s) symbology" &
	" and data."
		'
		'ToolStripButtonMLine
		'
		Me.ToolStripButtonMLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonMLine.Image = My.Resources.Resources.Mline
		Me.ToolStripButtonMLine.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonMLine.Name = "ToolStripButtonMLine"
		Me.ToolStripButtonMLine.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonMLine.Text = "MLine"
		Me.ToolStripButtonMLine.ToolTipText = "MLine - Creates multi-line segments with selected pay item(s) symbology and data."
		'
		'ToolStripButtonDrawSpline
		'
		Me.ToolStripButtonDrawSpline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonDrawSpline.Image = My.Resources.Resources.Spline
		Me.ToolStripButtonDrawSpline.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonDrawSpline.Name = "ToolStripButtonDrawSpline"
		Me.ToolStripButtonDrawSpline.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonDrawSpline.Text = "Spline"
		Me.ToolStripButtonDrawSpline.ToolTipText = "Spline - Creates a smooth curve that passes through or near specified points with" &
	" selected pay item(s) symbology and data."
		Me.ToolStripButtonDrawSpline.Visible = False
		'
		'ToolStripButtonInsertBlock
		'
		Me.ToolStripButtonInsertBlock.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonInsertBlock.Image = My.Resources.Resources.InsertBlock
		Me.ToolStripButtonInsertBlock.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonInsertBlock.Name = "ToolStripButtonInsertBlock"
		Me.ToolStripButtonInsertBlock.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonInsertBlock.Text = "Insert Block"
		Me.ToolStripButtonInsertBlock.ToolTipText = "Insert Block - Inserts a block into the current drawing with selected pay item(s)" &
	" symbology and data."
		'
		'ToolStripContainer1
		'
		Me.ToolStripContainer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		'
		'ToolStripContainer1.BottomToolStripPanel
		'
		Me.ToolStripContainer1.BottomToolStripPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
		Me.ToolStripContainer1.BottomToolStripPanel.Controls.Add(Me.ToolStripDraw)
		'
		'ToolStripContainer1.ContentPanel
		'
		Me.ToolStripContainer1.ContentPanel.AutoScroll = True
		Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.SplitContainerMainPayitemCategoriesAndListView)
		Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(395, 494)
		'
		'ToolStripContainer1.LeftToolStripPanel
		'
		Me.ToolStripContainer1.LeftToolStripPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
		Me.ToolStripContainer1.Location = New System.Drawing.Point(2, 3)
		Me.ToolStripContainer1.Name = "ToolStripContainer1"
		'
		'ToolStripContainer1.RightToolStripPanel
		'
		Me.ToolStripContainer1.RightToolStripPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
		Me.ToolStripContainer1.Size = New System.Drawing.Size(395, 544)
		Me.ToolStripContainer1.TabIndex = 13
		Me.ToolStripContainer1.Text = "ToolStripContainer1"
		'
		'ToolStripContainer1.TopToolStripPanel
		'
		Me.ToolStripContainer1.TopToolStripPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
		Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.ToolStripSearch)
		'
		'SplitContainerMainPayitemCategoriesAndListView
		'
		Me.SplitContainerMainPayitemCategoriesAndListView.BackColor = System.Drawing.SystemColors.Control
		Me.SplitContainerMainPayitemCategoriesAndListView.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SplitContainerMainPayitemCategoriesAndListView.Location = New System.Drawing.Point(0, 0)
		Me.SplitContainerMainPayitemCategoriesAndListView.Name = "SplitContainerMainPayitemCategoriesAndListView"
		Me.SplitContainerMainPayitemCategoriesAndListView.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'SplitContainerMainPayitemCategoriesAndListView.Panel1
		'
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel1.Controls.Add(Me.TabControl1)
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel1.Controls.Add(Me.TextBoxDatabasePath)
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel1MinSize = 160
		'
		'SplitContainerMainPayitemCategoriesAndListView.Panel2
		'
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel2.Controls.Add(Me.ToolStripContainer2)
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel2MinSize = 160
		Me.SplitContainerMainPayitemCategoriesAndListView.Size = New System.Drawing.Size(395, 494)
		Me.SplitContainerMainPayitemCategoriesAndListView.SplitterDistance = 241
		Me.SplitContainerMainPayitemCategoriesAndListView.TabIndex = 3
		'
		'TabControl1
		'
		Me.TabControl1.Controls.Add(Me.TabPageCategories)
		Me.TabControl1.Controls.Add(Me.TabPageXData)
		Me.TabControl1.Controls.Add(Me.TabPageSelected)
		Me.TabControl1.Controls.Add(Me.TabPageAlignments)
		Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TabControl1.Location = New System.Drawing.Point(0, 20)
		Me.TabControl1.Margin = New System.Windows.Forms.Padding(0)
		Me.TabControl1.Name = "TabControl1"
		Me.TabControl1.Padding = New System.Drawing.Point(0, 0)
		Me.TabControl1.SelectedIndex = 0
		Me.TabControl1.Size = New System.Drawing.Size(395, 221)
		Me.TabControl1.TabIndex = 4
		'
		'TabPageCategories
		'
		Me.TabPageCategories.Controls.Add(Me.TreeViewPayitems)
		Me.TabPageCategories.Location = New System.Drawing.Point(4, 22)
		Me.TabPageCategories.Margin = New System.Windows.Forms.Padding(0)
		Me.TabPageCategories.Name = "TabPageCategories"
		Me.TabPageCategories.Size = New System.Drawing.Size(387, 195)
		Me.TabPageCategories.TabIndex = 0
		Me.TabPageCategories.Text = "Pay Item Categories"
		Me.TabPageCategories.UseVisualStyleBackColor = True
		'
		'TreeViewPayitems
		'
		Me.TreeViewPayitems.ContextMenuStrip = Me.ContextMenuStripTreeViewPayitem
		Me.TreeViewPayitems.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TreeViewPayitems.ForeColor = System.Drawing.Color.DarkGreen
		Me.TreeViewPayitems.FullRowSelect = True
		Me.TreeViewPayitems.HideSelection = False
		Me.TreeViewPayitems.ImageIndex = 0
		Me.TreeViewPayitems.ImageList = Me.ImageListEntity
		Me.TreeViewPayitems.Location = New System.Drawing.Point(0, 0)
		Me.TreeViewPayitems.Margin = New System.Windows.Forms.Padding(0)
		Me.TreeViewPayitems.Name = "TreeViewPayitems"
		Me.TreeViewPayitems.SelectedImageIndex = 0
		Me.TreeViewPayitems.ShowLines = False
		Me.TreeViewPayitems.Size = New System.Drawing.Size(387, 195)
		Me.TreeViewPayitems.TabIndex = 1
		Me.ToolTipsGeneral.SetToolTip(Me.TreeViewPayitems, "Select category to jump to associated pay items")
		'
		'TabPageXData
		'
		Me.TabPageXData.Controls.Add(Me.ListViewProperties)
		Me.TabPageXData.Controls.Add(Me.ComboBoxRegAppNames)
		Me.TabPageXData.Location = New System.Drawing.Point(4, 22)
		Me.TabPageXData.Margin = New System.Windows.Forms.Padding(0)
		Me.TabPageXData.Name = "TabPageXData"
		Me.TabPageXData.Size = New System.Drawing.Size(387, 195)
		Me.TabPageXData.TabIndex = 1
		Me.TabPageXData.Text = "Entity XData"
		Me.TabPageXData.UseVisualStyleBackColor = True
		'
		'ListViewProperties
		'
		Me.ListViewProperties.AllowDrop = True
		Me.ListViewProperties.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderName, Me.ColumnHeaderValue})
		Me.ListViewProperties.ContextMenuStrip = Me.ContextMenuStripEntityPayItems
		Me.ListViewProperties.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ListViewProperties.ForeColor = System.Drawing.Color.DarkGreen
		Me.ListViewProperties.FullRowSelect = True
		Me.ListViewProperties.GridLines = True
		Me.ListViewProperties.HideSelection = False
		Me.ListViewProperties.Location = New System.Drawing.Point(0, 21)
		Me.ListViewProperties.MultiSelect = False
		Me.ListViewProperties.Name = "ListViewProperties"
		Me.ListViewProperties.Size = New System.Drawing.Size(387, 174)
		Me.ListViewProperties.TabIndex = 2
		Me.ToolTipsGeneral.SetToolTip(Me.ListViewProperties, "Click pay item to edit or right click to select pay items.")
		Me.ListViewProperties.UseCompatibleStateImageBehavior = False
		Me.ListViewProperties.View = System.Windows.Forms.View.Details
		'
		'ColumnHeaderName
		'
		Me.ColumnHeaderName.Text = "Name"
		Me.ColumnHeaderName.Width = 117
		'
		'ColumnHeaderValue
		'
		Me.ColumnHeaderValue.Text = "Value"
		Me.ColumnHeaderValue.Width = 300
		'
		'ContextMenuStripEntityPayItems
		'
		Me.ContextMenuStripEntityPayItems.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectPayItemsToolStripMenuItem})
		Me.ContextMenuStripEntityPayItems.Name = "ContextMenuStripEntityPayItems"
		Me.ContextMenuStripEntityPayItems.Size = New System.Drawing.Size(160, 26)
		'
		'SelectPayItemsToolStripMenuItem
		'
		Me.SelectPayItemsToolStripMenuItem.Name = "SelectPayItemsToolStripMenuItem"
		Me.SelectPayItemsToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
		Me.SelectPayItemsToolStripMenuItem.Text = "Select Pay Items"
		'
		'ComboBoxRegAppNames
		'
		Me.ComboBoxRegAppNames.Dock = System.Windows.Forms.DockStyle.Top
		Me.ComboBoxRegAppNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBoxRegAppNames.FormattingEnabled = True
		Me.ComboBoxRegAppNames.Location = New System.Drawing.Point(0, 0)
		Me.ComboBoxRegAppNames.Name = "ComboBoxRegAppNames"
		Me.ComboBoxRegAppNames.Size = New System.Drawing.Size(387, 21)
		Me.ComboBoxRegAppNames.TabIndex = 3
		'
		'TabPageSelected
		'
		Me.TabPageSelected.Controls.Add(Me.ListViewSelectedPayitems)
		Me.TabPageSelected.Controls.Add(Me.CheckBoxDrawWithCheckedPayItems)
		Me.TabPageSelected.Location = New System.Drawing.Point(4, 22)
		Me.TabPageSelected.Margin = New System.Windows.Forms.Padding(0)
		Me.TabPageSelected.Name = "TabPageSelected"
		Me.TabPageSelected.Size = New System.Drawing.Size(387, 195)
		Me.TabPageSelected.TabIndex = 2
		Me.TabPageSelected.Text = "Selected"
		Me.TabPageSelected.UseVisualStyleBackColor = True
		'
		'ListViewSelectedPayitems
		'
		Me.ListViewSelectedPayitems.AllowDrop = True
		Me.ListViewSelectedPayitems.CheckBoxes = True
		Me.ListViewSelectedPayitems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
		Me.ListViewSelectedPayitems.ContextMenuStrip = Me.ContextMenuStripSelectedPayItems
		Me.ListViewSelectedPayitems.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ListViewSelectedPayitems.ForeColor = System.Drawing.Color.DarkGreen
		Me.ListViewSelectedPayitems.FullRowSelect = True
		Me.ListViewSelectedPayitems.GridLines = True
		Me.ListViewSelectedPayitems.HideSelection = False
		Me.ListViewSelectedPayitems.Location = New System.Drawing.Point(0, 17)
		Me.ListViewSelectedPayitems.Name = "ListViewSelectedPayitems"
		Me.ListViewSelectedPayitems.Size = New System.Drawing.Size(387, 178)
		Me.ListViewSelectedPayitems.TabIndex = 2
		Me.ToolTipsGeneral.SetToolTip(Me.ListViewSelectedPayitems, "Select Pay Items and then right click for options")
		Me.ListViewSelectedPayitems.UseCompatibleStateImageBehavior = False
		Me.ListViewSelectedPayitems.View = System.Windows.Forms.View.Details
		'
		'ColumnHeader1
		'
		Me.ColumnHeader1.Text = "Pay Item Id"
		Me.ColumnHeader1.Width = 100
		'
		'ColumnHeader2
		'
		Me.ColumnHeader2.Text = "Description"
		Me.ColumnHeader2.Width = 300
		'
		'ContextMenuStripSelectedPayItems
		'
		Me.ContextMenuStripSelectedPayItems.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemAppendsPayItems, Me.ToolStripMenuItemReplacePayItems, Me.ToolStripSeparator5, Me.ToolStripMenuItemMoveTop, Me.ToolStripMenuItemMoveUp, Me.ToolStripMenuItemMoveDown, Me.ToolStripSeparator13, Me.ToolStripMenuItemRemovePayitem, Me.ClearListToolStripMenuItem})
		Me.ContextMenuStripSelectedPayItems.Name = "ContextMenuStrip1"
		Me.ContextMenuStripSelectedPayItems.Size = New System.Drawing.Size(228, 170)
		'
		'ToolStripMenuItemAppendsPayItems
		'
		Me.ToolStripMenuItemAppendsPayItems.Image = My.Resources.Resources.AssignPayitems
		Me.ToolStripMenuItemAppendsPayItems.Name = "ToolStripMenuItemAppendsPayItems"
		Me.ToolStripMenuItemAppendsPayItems.Size = New System.Drawing.Size(227, 22)
		Me.ToolStripMenuItemAppendsPayItems.Text = "&Append Checked Pay Item(s)"
		'
		'ToolStripMenuItemReplacePayItems
		'
		Me.ToolStripMenuItemReplacePayItems.Image = My.Resources.Resources.ReplacePayitems
		Me.ToolStripMenuItemReplacePayItems.Name = "ToolStripMenuItemReplacePayItems"
		Me.ToolStripMenuItemReplacePayItems.Size = New System.Drawing.Size(227, 22)
		Me.ToolStripMenuItemReplacePayItems.Text = "&Replace Checked Pay Item(s)"
		'
		'ToolStripSeparator5
		'
		Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
		Me.ToolStripSeparator5.Size = New System.Drawing.Size(224, 6)
		'
		'ToolStripMenuItemMoveTop
		'
		Me.ToolStripMenuItemMoveTop.Name = "ToolStripMenuItemMoveTop"
		Me.ToolStripMenuItemMoveTop.Size = New System.Drawing.Size(227, 22)
		Me.ToolStripMenuItemMoveTop.Text = "Move Pay Item to &Top"
		'
		'ToolStripMenuItemMoveUp
		'
		Me.ToolStripMenuItemMoveUp.Name = "ToolStripMenuItemMoveUp"
		Me.ToolStripMenuItemMoveUp.Size = New System.Drawing.Size(227, 22)
		Me.ToolStripMenuItemMoveUp.Text = "Move Pay Item &Up"
		'
		'ToolStripMenuItemMoveDown
		'
		Me.ToolStripMenuItemMoveDown.Name = "ToolStripMenuItemMoveDown"
		Me.ToolStripMenuItemMoveDown.Size = New System.Drawing.Size(227, 22)
		Me.ToolStripMenuItemMoveDown.Text = "Move Pay Item D&own"
		'
		'ToolStripSeparator13
		'
		Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
		Me.ToolStripSeparator13.Size = New System.Drawing.Size(224, 6)
		'
		'ToolStripMenuItemRemovePayitem
		'
		Me.ToolStripMenuItemRemovePayitem.Image = My.Resources.Resources.Delete
		Me.ToolStripMenuItemRemovePayitem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ToolStripMenuItemRemovePayitem.Name = "ToolStripMenuItemRemovePayitem"
		Me.ToolStripMenuItemRemovePayitem.ShowShortcutKeys = False
		Me.ToolStripMenuItemRemovePayitem.Size = New System.Drawing.Size(227, 22)
		Me.ToolStripMenuItemRemovePayitem.Text = "R&emove Pay Item(s) "
		'
		'ClearListToolStripMenuItem
		'
		Me.ClearListToolStripMenuItem.Image = CType(resources.GetObject("ClearListToolStripMenuItem.Image"), System.Drawing.Image)
		Me.ClearListToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ClearListToolStripMenuItem.Name = "ClearListToolStripMenuItem"
		Me.ClearListToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
		Me.ClearListToolStripMenuItem.Text = "&Clear List"
		'
		'CheckBoxDrawWithCheckedPayItems
		'
		Me.CheckBoxDrawWithCheckedPayItems.AutoSize = True
		Me.CheckBoxDrawWithCheckedPayItems.BackColor = System.Drawing.SystemColors.Control
		Me.CheckBoxDrawWithCheckedPayItems.Dock = System.Windows.Forms.DockStyle.Top
		Me.CheckBoxDrawWithCheckedPayItems.Enabled = False
		Me.CheckBoxDrawWithCheckedPayItems.Location = New System.Drawing.Point(0, 0)
		Me.CheckBoxDrawWithCheckedPayItems.Name = "CheckBoxDrawWithCheckedPayItems"
		Me.CheckBoxDrawWithCheckedPayItems.Size = New System.Drawing.Size(387, 17)
		Me.CheckBoxDrawWithCheckedPayItems.TabIndex = 3
		Me.CheckBoxDrawWithCheckedPayItems.Text = "Draw/Edit with Checked Pay Item(s)"
		Me.ToolTipsGeneral.SetToolTip(Me.CheckBoxDrawWithCheckedPayItems, "Appends checked pay item attributes when using drawing tools or edit tools")
		Me.CheckBoxDrawWithCheckedPayItems.UseVisualStyleBackColor = False
		'
		'TabPageAlignments
		'
		Me.TabPageAlignments.BackColor = System.Drawing.SystemColors.Control
		Me.TabPageAlignments.Controls.Add(Me.TreeViewAlignments)
		Me.TabPageAlignments.Controls.Add(Me.Panel1)
		Me.TabPageAlignments.Location = New System.Drawing.Point(4, 22)
		Me.TabPageAlignments.Name = "TabPageAlignments"
		Me.TabPageAlignments.Padding = New System.Windows.Forms.Padding(3)
		Me.TabPageAlignments.Size = New System.Drawing.Size(387, 195)
		Me.TabPageAlignments.TabIndex = 3
		Me.TabPageAlignments.Text = "Alignments"
		'
		'TreeViewAlignments
		'
		Me.TreeViewAlignments.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TreeViewAlignments.ImageIndex = 0
		Me.TreeViewAlignments.ImageList = Me.ImageListAlignments
		Me.TreeViewAlignments.Location = New System.Drawing.Point(3, 90)
		Me.TreeViewAlignments.Name = "TreeViewAlignments"
		Me.TreeViewAlignments.SelectedImageIndex = 0
		Me.TreeViewAlignments.Size = New System.Drawing.Size(381, 102)
		Me.TreeViewAlignments.TabIndex = 4
		'
		'ImageListAlignments
		'
		Me.ImageListAlignments.ImageStream = CType(resources.GetObject("ImageListAlignments.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageListAlignments.TransparentColor = System.Drawing.Color.Transparent
		Me.ImageListAlignments.Images.SetKeyName(0, "Drawing.png")
		Me.ImageListAlignments.Images.SetKeyName(1, "Alignment.png")
		Me.ImageListAlignments.Images.SetKeyName(2, "Hatch.png")
		'
		'Panel1
		'
		Me.Panel1.Controls.Add(Me.LabelAlignmentSelection)
		Me.Panel1.Controls.Add(Me.Label2)
		Me.Panel1.Controls.Add(Me.ButtonRefreshAlignments)
		Me.Panel1.Controls.Add(Me.ComboBoxAlignmentSelection)
		Me.Panel1.Controls.Add(Me.ButtonSelectAlignment)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel1.Location = New System.Drawing.Point(3, 3)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(381, 87)
		Me.Panel1.TabIndex = 5
		'
		'LabelAlignmentSelection
		'
		Me.LabelAlignmentSelection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.LabelAlignmentSelection.Dock = System.Windows.Forms.DockStyle.Top
		Me.LabelAlignmentSelection.Location = New System.Drawing.Point(0, 0)
		Me.LabelAlignmentSelection.Name = "LabelAlignmentSelection"
		Me.LabelAlignmentSelection.Size = New System.Drawing.Size(381, 52)
		Me.LabelAlignmentSelection.TabIndex = 0
		Me.LabelAlignmentSelection.Text = "Select an alignment name to associate with the pay item data attached to each ent" &
	"ity. The alignment name will be written to XData on each Placement or Entity Edit" &
	" action."
		Me.LabelAlignmentSelection.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(6, 63)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(53, 13)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "Alignment"
		'
		'ButtonRefreshAlignments
		'
		Me.ButtonRefreshAlignments.Image = My.Resources.Resources.Refresh
		Me.ButtonRefreshAlignments.Location = New System.Drawing.Point(273, 59)
		Me.ButtonRefreshAlignments.Name = "ButtonRefreshAlignments"
		Me.ButtonRefreshAlignments.Size = New System.Drawing.Size(20, 20)
		Me.ButtonRefreshAlignments.TabIndex = 3
		Me.ToolTipsGeneral.SetToolTip(Me.ButtonRefreshAlignments, "Refresh the list of alignment names from the current drawing.")
		Me.ButtonRefreshAlignments.UseVisualStyleBackColor = True
		'
		'ComboBoxAlignmentSelection
		'
		Me.ComboBoxAlignmentSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBoxAlignmentSelection.FormattingEnabled = True
		Me.ComboBoxAlignmentSelection.Location = New System.Drawing.Point(65, 59)
		Me.ComboBoxAlignmentSelection.Name = "ComboBoxAlignmentSelection"
		Me.ComboBoxAlignmentSelection.Size = New System.Drawing.Size(202, 21)
		Me.ComboBoxAlignmentSelection.TabIndex = 1
		'
		'ButtonSelectAlignment
		'
		Me.ButtonSelectAlignment.Image = My.Resources.Resources.PickObject
		Me.ButtonSelectAlignment.Location = New System.Drawing.Point(299, 59)
		Me.ButtonSelectAlignment.Name = "ButtonSelectAlignment"
		Me.ButtonSelectAlignment.Size = New System.Drawing.Size(20, 20)
		Me.ButtonSelectAlignment.TabIndex = 3
		Me.ToolTipsGeneral.SetToolTip(Me.ButtonSelectAlignment, "Graphically select alignment from the current drawing.")
		Me.ButtonSelectAlignment.UseVisualStyleBackColor = True
		'
		'TextBoxDatabasePath
		'
		Me.TextBoxDatabasePath.Dock = System.Windows.Forms.DockStyle.Top
		Me.TextBoxDatabasePath.Location = New System.Drawing.Point(0, 0)
		Me.TextBoxDatabasePath.Name = "TextBoxDatabasePath"
		Me.TextBoxDatabasePath.ReadOnly = True
		Me.TextBoxDatabasePath.Size = New System.Drawing.Size(395, 20)
		Me.TextBoxDatabasePath.TabIndex = 7
		Me.TextBoxDatabasePath.Text = "  DB Path = DatabaseDB.xml"
		Me.ToolTipsGeneral.SetToolTip(Me.TextBoxDatabasePath, "Click to select pay item database.")
		'
		'ToolStripContainer2
		'
		'
		'ToolStripContainer2.ContentPanel
		'
		Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.ListViewPayitems)
		Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.ListViewFilteredPayitems)
		Me.ToolStripContainer2.ContentPanel.Size = New System.Drawing.Size(395, 224)
		Me.ToolStripContainer2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ToolStripContainer2.Location = New System.Drawing.Point(0, 0)
		Me.ToolStripContainer2.Name = "ToolStripContainer2"
		Me.ToolStripContainer2.Size = New System.Drawing.Size(395, 249)
		Me.ToolStripContainer2.TabIndex = 4
		Me.ToolStripContainer2.Text = "ToolStripContainer2"
		'
		'ToolStripContainer2.TopToolStripPanel
		'
		Me.ToolStripContainer2.TopToolStripPanel.Controls.Add(Me.ToolStripMain)
		'
		'ListViewPayitems
		'
		Me.ListViewPayitems.AllowDrop = True
		Me.ListViewPayitems.ContextMenuStrip = Me.ContextMenuStripListViewPayitem
		Me.ListViewPayitems.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ListViewPayitems.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ListViewPayitems.FullRowSelect = True
		Me.ListViewPayitems.GridLines = True
		Me.ListViewPayitems.HideSelection = False
		Me.ListViewPayitems.Location = New System.Drawing.Point(0, 0)
		Me.ListViewPayitems.Margin = New System.Windows.Forms.Padding(0)
		Me.ListViewPayitems.Name = "ListViewPayitems"
		Me.ListViewPayitems.Size = New System.Drawing.Size(395, 224)
		Me.ListViewPayitems.SmallImageList = Me.ImageListEntity
		Me.ListViewPayitems.TabIndex = 4
		Me.ToolTipsGeneral.SetToolTip(Me.ListViewPayitems, "Select pay item as current, double click for default command, right click for opti" &
	"ons or drag to select pay items.")
		Me.ListViewPayitems.UseCompatibleStateImageBehavior = False
		Me.ListViewPayitems.View = System.Windows.Forms.View.Details
		Me.ListViewPayitems.Visible = False
		'
		'ListViewFilteredPayitems
		'
		Me.ListViewFilteredPayitems.AllowDrop = True
		Me.ListViewFilteredPayitems.BackColor = System.Drawing.Color.White
		Me.ListViewFilteredPayitems.ContextMenuStrip = Me.ContextMenuStripListViewPayitem
		Me.ListViewFilteredPayitems.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ListViewFilteredPayitems.FullRowSelect = True
		Me.ListViewFilteredPayitems.GridLines = True
		Me.ListViewFilteredPayitems.HideSelection = False
		Me.ListViewFilteredPayitems.Location = New System.Drawing.Point(0, 0)
		Me.ListViewFilteredPayitems.Margin = New System.Windows.Forms.Padding(0)
		Me.ListViewFilteredPayitems.Name = "ListViewFilteredPayitems"
		Me.ListViewFilteredPayitems.Size = New System.Drawing.Size(395, 224)
		Me.ListViewFilteredPayitems.SmallImageList = Me.ImageListEntity
		Me.ListViewFilteredPayitems.TabIndex = 3
		Me.ToolTipsGeneral.SetToolTip(Me.ListViewFilteredPayitems, "Select pay item as current, double click for default command, right click for opti" &
	"ons or drag to select pay items.")
		Me.ListViewFilteredPayitems.UseCompatibleStateImageBehavior = False
		Me.ListViewFilteredPayitems.View = System.Windows.Forms.View.Details
		Me.ListViewFilteredPayitems.Visible = False
		'
		'ToolStripSearch
		'
		Me.ToolStripSearch.Dock = System.Windows.Forms.DockStyle.None
		Me.ToolStripSearch.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButtonFile, Me.ToolStripDropDownButtonView, Me.ToolStripSeparator8, Me.ToolStripButtonIdentifyPayitems, Me.ToolStripSeparatorID, Me.ToolStripButtonAppendsPayitems, Me.ToolStripButtonReplacePayitems, Me.ToolStripButtonFillRegion1, Me.ToolStripButtonRemovesPayitems, Me.ToolStripButtonEditPayItems, Me.ToolStripButtonMatchProp, Me.ToolStripSeparator17, Me.ToolStripSplitButtonLabelEntity, Me.ToolStripDropDownButtonHighlightOptions, Me.ToolStripSeparator19, Me.ToolStripDropDownButtonTools, Me.ToolStripDropDownButtonHelp, Me.ToolStripButtonShowProperties, Me.ToolStripButtonAddToSelected})
		Me.ToolStripSearch.Location = New System.Drawing.Point(3, 0)
		Me.ToolStripSearch.Name = "ToolStripSearch"
		Me.ToolStripSearch.Size = New System.Drawing.Size(392, 25)
		Me.ToolStripSearch.TabIndex = 2
		'
		'ToolStripDropDownButtonFile
		'
		Me.ToolStripDropDownButtonFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.ToolStripDropDownButtonFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemOpenPayitemDatabase, Me.ToolStripMenuItemSavePayitemDatabase, Me.ToolStripMenuItemSaveAsPayitemDatabase, Me.ToolStripSeparator22, Me.ToolStripMenuItemRecentFiles, Me.ToolStripMenuItemExportPayitems, Me.ToolStripSeparator23, Me.ToolStripMenuItemImportDefault})
		Me.ToolStripDropDownButtonFile.Image = My.Resources.Resources.OpenDatabase
		Me.ToolStripDropDownButtonFile.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripDropDownButtonFile.Name = "ToolStripDropDownButtonFile"
		Me.ToolStripDropDownButtonFile.Size = New System.Drawing.Size(38, 22)
		Me.ToolStripDropDownButtonFile.Text = "&File"
		'
		'ToolStripMenuItemOpenPayitemDatabase
		'
		Me.ToolStripMenuItemOpenPayitemDatabase.Image = My.Resources.Resources.OpenDatabase
		Me.ToolStripMenuItemOpenPayitemDatabase.Name = "ToolStripMenuItemOpenPayitemDatabase"
		Me.ToolStripMenuItemOpenPayitemDatabase.Size = New System.Drawing.Size(136, 22)
		Me.ToolStripMenuItemOpenPayitemDatabase.Text = "&Open..."
		'
		'ToolStripMenuItemSavePayitemDatabase
		'
		Me.ToolStripMenuItemSavePayitemDatabase.Image = My.Resources.Resources.Save
		Me.ToolStripMenuItemSavePayitemDatabase.Name = "ToolStripMenuItemSavePayitemDatabase"
		Me.ToolStripMenuItemSavePayitemDatabase.Size = New System.Drawing.Size(136, 22)
		Me.ToolStripMenuItemSavePayitemDatabase.Text = "&Save"
		'
		'ToolStripMenuItemSaveAsPayitemDatabase
		'
		Me.ToolStripMenuItemSaveAsPayitemDatabase.Image = My.Resources.Resources.Save
		Me.ToolStripMenuItemSaveAsPayitemDatabase.Name = "ToolStripMenuItemSaveAsPayitemDatabase"
		Me.ToolStripMenuItemSaveAsPayitemDatabase.Size = New System.Drawing.Size(136, 22)
		Me.ToolStripMenuItemSaveAsPayitemDatabase.Text = "Save &As..."
		'
		'ToolStripSeparator22
		'
		Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
		Me.ToolStripSeparator22.Size = New System.Drawing.Size(133, 6)
		'
		'ToolStripMenuItemRecentFiles
		'
		Me.ToolStripMenuItemRecentFiles.Name = "ToolStripMenuItemRecentFiles"
		Me.ToolStripMenuItemRecentFiles.Size = New System.Drawing.Size(136, 22)
		Me.ToolStripMenuItemRecentFiles.Text = "&Recent Files"
		'
		'ToolStripMenuItemExportPayitems
		'
		Me.ToolStripMenuItemExportPayitems.Name = "ToolStripMenuItemExportPayitems"
		Me.ToolStripMenuItemExportPayitems.Size = New System.Drawing.Size(136, 22)
		Me.ToolStripMenuItemExportPayitems.Text = "&Export..."
		Me.ToolStripMenuItemExportPayitems.ToolTipText = "Export pay item data in AECMerge format."
		'
		'ToolStripSeparator23
		'
		Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
		Me.ToolStripSeparator23.Size = New System.Drawing.Size(133, 6)
		'
		'ToolStripMenuItemImportDefault
		'
		Me.ToolStripMenuItemImportDefault.Image = My.Resources.Resources.text
		Me.ToolStripMenuItemImportDefault.Name = "ToolStripMenuItemImportDefault"
		Me.ToolStripMenuItemImportDefault.Size = New System.Drawing.Size(136, 22)
		Me.ToolStripMenuItemImportDefault.Text = "&Default..."
		Me.ToolStripMenuItemImportDefault.ToolTipText = "Open and process default pay items database."
		'
		'ToolStripDropDownButtonView
		'
		Me.ToolStripDropDownButtonView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.ToolStripDropDownButtonView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowCategoriesToolStripMenuItem, Me.HideCategoriesToolStripMenuItem, Me.ToolStripSeparator3, Me.HorizontalViewToolStripMenuItem, Me.ShowDraftingItemsToolStripMenuItem})
		Me.ToolStripDropDownButtonView.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripDropDownButtonView.Name = "ToolStripDropDownButtonView"
		Me.ToolStripDropDownButtonView.Size = New System.Drawing.Size(45, 22)
		Me.ToolStripDropDownButtonView.Text = "&View"
		Me.ToolStripDropDownButtonView.ToolTipText = "Setup pay item and category views."
		'
		'ShowCategoriesToolStripMenuItem
		'
		Me.ShowCategoriesToolStripMenuItem.Checked = True
		Me.ShowCategoriesToolStripMenuItem.CheckOnClick = True
		Me.ShowCategoriesToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
		Me.ShowCategoriesToolStripMenuItem.Image = My.Resources.Resources.Categories
		Me.ShowCategoriesToolStripMenuItem.Name = "ShowCategoriesToolStripMenuItem"
		Me.ShowCategoriesToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
		Me.ShowCategoriesToolStripMenuItem.Text = "&Show Categories"
		'
		'HideCategoriesToolStripMenuItem
		'
		Me.HideCategoriesToolStripMenuItem.CheckOnClick = True
		Me.HideCategoriesToolStripMenuItem.Image = My.Resources.Resources.CategoriesOff
		Me.HideCategoriesToolStripMenuItem.Name = "HideCategoriesToolStripMenuItem"
		Me.HideCategoriesToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
		Me.HideCategoriesToolStripMenuItem.Text = "&Hide Categories"
		'
		'ToolStripSeparator3
		'
		Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
		Me.ToolStripSeparator3.Size = New System.Drawing.Size(159, 6)
		'
		'HorizontalViewToolStripMenuItem
		'
		Me.HorizontalViewToolStripMenuItem.CheckOnClick = True
		Me.HorizontalViewToolStripMenuItem.Image = My.Resources.Resources.Horizontal
		Me.HorizontalViewToolStripMenuItem.Name = "HorizontalViewToolStripMenuItem"
		Me.HorizontalViewToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
		Me.HorizontalViewToolStripMenuItem.Text = "Horizontal &View"
		'
		'ShowDraftingItemsToolStripMenuItem
		'
		Me.ShowDraftingItemsToolStripMenuItem.Name = "ShowDraftingItemsToolStripMenuItem"
		Me.ShowDraftingItemsToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
		Me.ShowDraftingItemsToolStripMenuItem.Text = "Drafting Items"
		Me.ShowDraftingItemsToolStripMenuItem.Visible = False
		'
		'ToolStripSeparator8
		'
		Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
		Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
		'
		'ToolStripButtonIdentifyPayitems
		'
		Me.ToolStripButtonIdentifyPayitems.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonIdentifyPayitems.Image = My.Resources.Resources.id
		Me.ToolStripButtonIdentifyPayitems.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonIdentifyPayitems.Name = "ToolStripButtonIdentifyPayitems"
		Me.ToolStripButtonIdentifyPayitems.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonIdentifyPayitems.ToolTipText = "Select to identify or identify selected entity."
		'
		'ToolStripSeparatorID
		'
		Me.ToolStripSeparatorID.Name = "ToolStripSeparatorID"
		Me.ToolStripSeparatorID.Size = New System.Drawing.Size(6, 25)
		'
		'ToolStripButtonAppendsPayitems
		'
		Me.ToolStripButtonAppendsPayitems.AutoToolTip = False
		Me.ToolStripButtonAppendsPayitems.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonAppendsPayitems.Image = My.Resources.Resources.AssignPayitems
		Me.ToolStripButtonAppendsPayitems.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonAppendsPayitems.Name = "ToolStripButtonAppendsPayitems"
		Me.ToolStripButtonAppendsPayitems.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonAppendsPayitems.Text = "Append pay items"
		Me.ToolStripButtonAppendsPayitems.ToolTipText = "Append the selected pay item(s) or design data to object(s)."
		'
		'ToolStripButtonReplacePayitems
		'
		Me.ToolStripButtonReplacePayitems.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonReplacePayitems.Image = My.Resources.Resources.ReplacePayitems
		Me.ToolStripButtonReplacePayitems.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonReplacePayitems.Name = "ToolStripButtonReplacePayitems"
		Me.ToolStripButtonReplacePayitems.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonReplacePayitems.Text = "Replace pay items"
		Me.ToolStripButtonReplacePayitems.ToolTipText = "Replaces pay item(s) or design data for the selected object(s)."
		'
		'ToolStripButtonFillRegion1
		'
		Me.ToolStripButtonFillRegion1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonFillRegion1.Image = My.Resources.Resources.AssignArea
		Me.ToolStripButtonFillRegion1.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonFillRegion1.Name = "ToolStripButtonFillRegion1"
		Me.ToolStripButtonFillRegion1.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonFillRegion1.Text = "&Fill Region"
		Me.ToolStripButtonFillRegion1.ToolTipText = "Fill closed region with hatch and attach selected pay item(s) or design data."
		'
		'ToolStripButtonRemovesPayitems
		'
		Me.ToolStripButtonRemovesPayitems.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonRemovesPayitems.Image = My.Resources.Resources.RemovePayitems
		Me.ToolStripButtonRemovesPayitems.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonRemovesPayitems.Name = "ToolStripButtonRemovesPayitems"
		Me.ToolStripButtonRemovesPayitems.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonRemovesPayitems.Text = "Remove Pay Item Data"
		Me.ToolStripButtonRemovesPayitems.ToolTipText = "Remove all pay item and design data for selected object(s)."
		'
		'ToolStripButtonEditPayItems
		'
		Me.ToolStripButtonEditPayItems.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonEditPayItems.Image = My.Resources.Resources.EditPayitems
		Me.ToolStripButtonEditPayItems.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonEditPayItems.Name = "ToolStripButtonEditPayItems"
		Me.ToolStripButtonEditPayItems.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonEditPayItems.Text = "Edit pay items"
		Me.ToolStripButtonEditPayItems.ToolTipText = "Edit pay item(s) or design data on selected object."
		'
		'ToolStripButtonMatchProp
		'
		Me.ToolStripButtonMatchProp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonMatchProp.Image = My.Resources.Resources.MatchProp
		Me.ToolStripButtonMatchProp.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonMatchProp.Name = "ToolStripButtonMatchProp"
		Me.ToolStripButtonMatchProp.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonMatchProp.Text = "Match Properties"
		'
		'ToolStripSeparator17
		'
		Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
		Me.ToolStripSeparator17.Size = New System.Drawing.Size(6, 25)
		'
		'ToolStripSplitButtonLabelEntity
		'
		Me.ToolStripSplitButtonLabelEntity.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripSplitButtonLabelEntity.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemIdentifyAreaFromLabel, Me.ToolStripMenuItemIDAreaDelete, Me.FindAreaByIDToolStripMenuItem})
		Me.ToolStripSplitButtonLabelEntity.Image = My.Resources.Resources.Label
		Me.ToolStripSplitButtonLabelEntity.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripSplitButtonLabelEntity.Name = "ToolStripSplitButtonLabelEntity"
		Me.ToolStripSplitButtonLabelEntity.Size = New System.Drawing.Size(32, 22)
		Me.ToolStripSplitButtonLabelEntity.Text = "Hatch Area Labels"
		'
		'ToolStripMenuItemIdentifyAreaFromLabel
		'
		Me.ToolStripMenuItemIdentifyAreaFromLabel.Image = My.Resources.Resources.LabelID
		Me.ToolStripMenuItemIdentifyAreaFromLabel.Name = "ToolStripMenuItemIdentifyAreaFromLabel"
		Me.ToolStripMenuItemIdentifyAreaFromLabel.Size = New System.Drawing.Size(202, 22)
		Me.ToolStripMenuItemIdentifyAreaFromLabel.Text = "&ID Area"
		'
		'ToolStripMenuItemIDAreaDelete
		'
		Me.ToolStripMenuItemIDAreaDelete.Image = My.Resources.Resources.LabelDelete
		Me.ToolStripMenuItemIDAreaDelete.Name = "ToolStripMenuItemIDAreaDelete"
		Me.ToolStripMenuItemIDAreaDelete.Size = New System.Drawing.Size(202, 22)
		Me.ToolStripMenuItemIDAreaDelete.Text = "&Delete Hatch Area/Label"
		Me.ToolStripMenuItemIDAreaDelete.ToolTipText = "Select hatch area(s) or area label(s) to delete as pair(s)."
		'
		'FindAreaByIDToolStripMenuItem
		'
		Me.FindAreaByIDToolStripMenuItem.Name = "FindAreaByIDToolStripMenuItem"
		Me.FindAreaByIDToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
		Me.FindAreaByIDToolStripMenuItem.Text = "&Find Area by ID"
		'
		'ToolStripDropDownButtonHighlightOptions
		'
		Me.ToolStripDropDownButtonHighlightOptions.AutoToolTip = False
		Me.ToolStripDropDownButtonHighlightOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripDropDownButtonHighlightOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemHighlightObjectsWithPayItems, Me.ToolStripMenuItemHighlightObjectsWithoutPayItems, Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems, Me.ToolStripMenuItemToggleHighlightorShow, Me.ToolStripMenuItemClearHighlight, Me.ToolStripSeparator10, Me.ToolStripMenuItemSelectEntities})
		Me.ToolStripDropDownButtonHighlightOptions.Image = My.Resources.Resources.ClearHighlighted1
		Me.ToolStripDropDownButtonHighlightOptions.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripDropDownButtonHighlightOptions.Name = "ToolStripDropDownButtonHighlightOptions"
		Me.ToolStripDropDownButtonHighlightOptions.Size = New System.Drawing.Size(29, 22)
		'
		'ToolStripMenuItemHighlightObjectsWithPayItems
		'
		Me.ToolStripMenuItemHighlightObjectsWithPayItems.Image = My.Resources.Resources.HighlightWith
		Me.ToolStripMenuItemHighlightObjectsWithPayItems.Name = "ToolStripMenuItemHighlightObjectsWithPayItems"
		Me.ToolStripMenuItemHighlightObjectsWithPayItems.Size = New System.Drawing.Size(291, 22)
		Me.ToolStripMenuItemHighlightObjectsWithPayItems.Text = "Highlight objects with pay items"
		'
		'ToolStripMenuItemHighlightObjectsWithoutPayItems
		'
		Me.ToolStripMenuItemHighlightObjectsWithoutPayItems.Image = My.Resources.Resources.HighlightWithout
		Me.ToolStripMenuItemHighlightObjectsWithoutPayItems.Name = "ToolStripMenuItemHighlightObjectsWithoutPayItems"
		Me.ToolStripMenuItemHighlightObjectsWithoutPayItems.Size = New System.Drawing.Size(291, 22)
		Me.ToolStripMenuItemHighlightObjectsWithoutPayItems.Text = "Highlight objects without pay items"
		'
		'ToolStripMenuItemHighlightObjectsWithSelectedPayItems
		'
		Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Image = My.Resources.Resources.HighlightWithSelected
		Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Name = "ToolStripMenuItemHighlightObjectsWithSelectedPayItems"
		Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Size = New System.Drawing.Size(291, 22)
		Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Text = "Highlight objects with selected pay items"
		'
		'ToolStripMenuItemToggleHighlightorShow
		'
		Me.ToolStripMenuItemToggleHighlightorShow.Checked = True
		Me.ToolStripMenuItemToggleHighlightorShow.CheckState = System.Windows.Forms.CheckState.Checked
		Me.ToolStripMenuItemToggleHighlightorShow.Name = "ToolStripMenuItemToggleHighlightorShow"
		Me.ToolStripMenuItemToggleHighlightorShow.Size = New System.Drawing.Size(291, 22)
		Me.ToolStripMenuItemToggleHighlightorShow.Text = "Toggle Highlight/Show"
		'
		'ToolStripMenuItemClearHighlight
		'
		Me.ToolStripMenuItemClearHighlight.Checked = True
		Me.ToolStripMenuItemClearHighlight.CheckState = System.Windows.Forms.CheckState.Checked
		Me.ToolStripMenuItemClearHighlight.Image = My.Resources.Resources.ClearHighlighted
		Me.ToolStripMenuItemClearHighlight.Name = "ToolStripMenuItemClearHighlight"
		Me.ToolStripMenuItemClearHighlight.Size = New System.Drawing.Size(291, 22)
		Me.ToolStripMenuItemClearHighlight.Text = "&Clear Highlight"
		'
		'ToolStripSeparator10
		'
		Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
		Me.ToolStripSeparator10.Size = New System.Drawing.Size(288, 6)
		'
		'ToolStripMenuItemSelectEntities
		'
		Me.ToolStripMenuItemSelectEntities.Name = "ToolStripMenuItemSelectEntities"
		Me.ToolStripMenuItemSelectEntities.Size = New System.Drawing.Size(291, 22)
		Me.ToolStripMenuItemSelectEntities.Text = "Select Entities "
		Me.ToolStripMenuItemSelectEntities.ToolTipText = "Select entities found during Highlight/Show."
		'
		'ToolStripSeparator19
		'
		Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
		Me.ToolStripSeparator19.Size = New System.Drawing.Size(6, 25)
		'
		'ToolStripDropDownButtonTools
		'
		Me.ToolStripDropDownButtonTools.AutoToolTip = False
		Me.ToolStripDropDownButtonTools.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.ToolStripDropDownButtonTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemShowLayerWarning, Me.ToolStripMenuItemShowDrawingTools, Me.ToolStripMenuItemShowToolstripsTooltips, Me.ToolStripMenuItemShowObjectProperties, Me.ToolStripSeparator4, Me.ToolStripMenuItemTestBlocks, Me.ToolStripMenuItemTestLayers, Me.PayItemExceptionsToolStripMenuItem, Me.ToolStripSeparator14, Me.ToolStripMenuItemVerifyEnvironment, Me.ToolStripSeparator21, Me.ToolStripMenuItemOptions, Me.ToolStripMenuItemDebug})
		Me.ToolStripDropDownButtonTools.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripDropDownButtonTools.Name = "ToolStripDropDownButtonTools"
		Me.ToolStripDropDownButtonTools.Size = New System.Drawing.Size(49, 22)
		Me.ToolStripDropDownButtonTools.Text = "&Tools"
		'
		'ToolStripMenuItemShowLayerWarning
		'
		Me.ToolStripMenuItemShowLayerWarning.CheckOnClick = True
		Me.ToolStripMenuItemShowLayerWarning.Image = My.Resources.Resources.Yield
		Me.ToolStripMenuItemShowLayerWarning.Name = "ToolStripMenuItemShowLayerWarning"
		Me.ToolStripMenuItemShowLayerWarning.Size = New System.Drawing.Size(204, 22)
		Me.ToolStripMenuItemShowLayerWarning.Text = "Show Layer &Warning"
		'
		'ToolStripMenuItemShowDrawingTools
		'
		Me.ToolStripMenuItemShowDrawingTools.CheckOnClick = True
		Me.ToolStripMenuItemShowDrawingTools.Image = My.Resources.Resources.InsertBlock
		Me.ToolStripMenuItemShowDrawingTools.Name = "ToolStripMenuItemShowDrawingTools"
		Me.ToolStripMenuItemShowDrawingTools.Size = New System.Drawing.Size(204, 22)
		Me.ToolStripMenuItemShowDrawingTools.Text = "Show &Drawing Tools"
		'
		'ToolStripMenuItemShowToolstripsTooltips
		'
		Me.ToolStripMenuItemShowToolstripsTooltips.CheckOnClick = True
		Me.ToolStripMenuItemShowToolstripsTooltips.Image = My.Resources.Resources.information3
		Me.ToolStripMenuItemShowToolstripsTooltips.Name = "ToolStripMenuItemShowToolstripsTooltips"
		Me.ToolStripMenuItemShowToolstripsTooltips.Size = New System.Drawing.Size(204, 22)
		Me.ToolStripMenuItemShowToolstripsTooltips.Text = "Show &Tool Tips"
		'
		'ToolStripMenuItemShowObjectProperties
		'
		Me.ToolStripMenuItemShowObjectProperties.CheckOnClick = True
		Me.ToolStripMenuItemShowObjectProperties.Image = My.Resources.Resources.Properties
		Me.ToolStripMenuItemShowObjectProperties.Name = "ToolStripMenuItemShowObjectProperties"
		Me.ToolStripMenuItemShowObjectProperties.Size = New System.Drawing.Size(204, 22)
		Me.ToolStripMenuItemShowObjectProperties.Text = "Show &XData Pop-up Info"
		'
		'ToolStripSeparator4
		'
		Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
		Me.ToolStripSeparator4.Size = New System.Drawing.Size(201, 6)
		'
		'ToolStripMenuItemTestBlocks
		'
		Me.ToolStripMenuItemTestBlocks.Name = "ToolStripMenuItemTestBlocks"
		Me.ToolStripMenuItemTestBlocks.Size = New System.Drawing.Size(204, 22)
		Me.ToolStripMenuItemTestBlocks.Text = "Verify &Blocks"
		'
		'ToolStripMenuItemTestLayers
		'
		Me.ToolStripMenuItemTestLayers.Name = "ToolStripMenuItemTestLayers"
		Me.ToolStripMenuItemTestLayers.Size = New System.Drawing.Size(204, 22)
		Me.ToolStripMenuItemTestLayers.Text = "Verify &Layers"
		'
		'PayItemExceptionsToolStripMenuItem
		'
		Me.PayItemExceptionsToolStripMenuItem.Name = "PayItemExceptionsToolStripMenuItem"
		Me.PayItemExceptionsToolStripMenuItem.Size = New System.Drawing.Size(204, 22)
		Me.PayItemExceptionsToolStripMenuItem.Text = "Verify &Pay Items..."
		'
		'ToolStripSeparator14
		'
		Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
		Me.ToolStripSeparator14.Size = New System.Drawing.Size(201, 6)
		'
		'ToolStripMenuItemVerifyEnvironment
		'
		Me.ToolStripMenuItemVerifyEnvironment.Image = My.Resources.Resources.Magnify
		Me.ToolStripMenuItemVerifyEnvironment.Name = "ToolStripMenuItemVerifyEnvironment"
		Me.ToolStripMenuItemVerifyEnvironment.Size = New System.Drawing.Size(204, 22)
		Me.ToolStripMenuItemVerifyEnvironment.Text = "Verify &Environment..."
		'
		'ToolStripSeparator21
		'
		Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
		Me.ToolStripSeparator21.Size = New System.Drawing.Size(201, 6)
		'
		'ToolStripMenuItemOptions
		'
		Me.ToolStripMenuItemOptions.Name = "ToolStripMenuItemOptions"
		Me.ToolStripMenuItemOptions.Size = New System.Drawing.Size(204, 22)
		Me.ToolStripMenuItemOptions.Text = "&Options..."
		'
		'ToolStripMenuItemDebug
		'
		Me.ToolStripMenuItemDebug.Name = "ToolStripMenuItemDebug"
		Me.ToolStripMenuItemDebug.Size = New System.Drawing.Size(204, 22)
		Me.ToolStripMenuItemDebug.Text = "Deb&ug..."
		Me.ToolStripMenuItemDebug.Visible = False
		'
		'ToolStripDropDownButtonHelp
		'
		Me.ToolStripDropDownButtonHelp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
		Me.ToolStripDropDownButtonHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripDropDownButtonHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReadmeToolStripMenuItem, Me.LogFileToolStripMenuItem, Me.ReferenceGuideToolStripMenuItem, Me.ToolStripSeparator15, Me.AboutToolStripMenuItem})
		Me.ToolStripDropDownButtonHelp.Image = CType(resources.GetObject("ToolStripDropDownButtonHelp.Image"), System.Drawing.Image)
		Me.ToolStripDropDownButtonHelp.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(1, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.ToolStripDropDownButtonHelp.Name = "ToolStripDropDownButtonHelp"
		Me.ToolStripDropDownButtonHelp.Size = New System.Drawing.Size(29, 22)
		Me.ToolStripDropDownButtonHelp.Text = "Help"
		'
		'ReadmeToolStripMenuItem
		'
		Me.ReadmeToolStripMenuItem.Name = "ReadmeToolStripMenuItem"
		Me.ReadmeToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
		Me.ReadmeToolStripMenuItem.Text = "&Readme"
		'
		'LogFileToolStripMenuItem
		'
		Me.LogFileToolStripMenuItem.Name = "LogFileToolStripMenuItem"
		Me.LogFileToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
		Me.LogFileToolStripMenuItem.Text = "&Log File"
		'
		'ReferenceGuideToolStripMenuItem
		'
		Me.ReferenceGuideToolStripMenuItem.Name = "ReferenceGuideToolStripMenuItem"
		Me.ReferenceGuideToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
		Me.ReferenceGuideToolStripMenuItem.Text = "Reference &Guide"
		'
		'ToolStripSeparator15
		'
		Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
		Me.ToolStripSeparator15.Size = New System.Drawing.Size(157, 6)
		'
		'AboutToolStripMenuItem
		'
		Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
		Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
		Me.AboutToolStripMenuItem.Text = "&About"
		'
		'ToolStripButtonShowProperties
		'
		Me.ToolStripButtonShowProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonShowProperties.Image = My.Resources.Resources.text
		Me.ToolStripButtonShowProperties.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonShowProperties.Name = "ToolStripButtonShowProperties"
		Me.ToolStripButtonShowProperties.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonShowProperties.Text = "Show/Hide Properties palette"
		Me.ToolStripButtonShowProperties.Visible = False
		'
		'ToolStripButtonAddToSelected
		'
		Me.ToolStripButtonAddToSelected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButtonAddToSelected.Image = My.Resources.Resources.Plus
		Me.ToolStripButtonAddToSelected.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ToolStripButtonAddToSelected.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripButtonAddToSelected.Name = "ToolStripButtonAddToSelected"
		Me.ToolStripButtonAddToSelected.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButtonAddToSelected.Text = "Add To Selected Pay Items"
		Me.ToolStripButtonAddToSelected.ToolTipText = "Adds pay item(s) to Selected Pay Items list"
		Me.ToolStripButtonAddToSelected.Visible = False
		'
		'ToolStripMenuItem5
		'
		Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
		Me.ToolStripMenuItem5.Size = New System.Drawing.Size(196, 22)
		Me.ToolStripMenuItem5.Text = "&Add to Favorites"
		'
		'ToolStripMenuItem6
		'
		Me.ToolStripMenuItem6.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem7, Me.ToolStripSeparator6})
		Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
		Me.ToolStripMenuItem6.Size = New System.Drawing.Size(196, 22)
		Me.ToolStripMenuItem6.Text = "&Remove from Favorites"
		'
		'ToolStripMenuItem7
		'
		Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
		Me.ToolStripMenuItem7.Size = New System.Drawing.Size(192, 22)
		Me.ToolStripMenuItem7.Text = "Select Item to Remove"
		'
		'ToolStripSeparator6
		'
		Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
		Me.ToolStripSeparator6.Size = New System.Drawing.Size(189, 6)
		'
		'ToolStripSeparator7
		'
		Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
		Me.ToolStripSeparator7.Size = New System.Drawing.Size(193, 6)
		'
		'ContextMenuStripHelp
		'
		Me.ContextMenuStripHelp.Name = "ContextMenuStripHelp"
		Me.ContextMenuStripHelp.Size = New System.Drawing.Size(61, 4)
		'
		'ToolTipsGeneral
		'
		Me.ToolTipsGeneral.AutoPopDelay = 5000
		Me.ToolTipsGeneral.InitialDelay = 500
		Me.ToolTipsGeneral.ReshowDelay = 100
		'
		'OpenFileDialogPayitemsCustomDatabase
		'
		Me.OpenFileDialogPayitemsCustomDatabase.CheckFileExists = False
		Me.OpenFileDialogPayitemsCustomDatabase.DefaultExt = "xml"
		Me.OpenFileDialogPayitemsCustomDatabase.FileName = "PayitemsDB.xml"
		Me.OpenFileDialogPayitemsCustomDatabase.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
		Me.OpenFileDialogPayitemsCustomDatabase.Title = "Save Custom Pay Items Database "
		'
		'SaveFileDialogPayitemsCustomDatabase
		'
		Me.SaveFileDialogPayitemsCustomDatabase.DefaultExt = "xml"
		Me.SaveFileDialogPayitemsCustomDatabase.FileName = "PayitemsDB.xml"
		Me.SaveFileDialogPayitemsCustomDatabase.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
		'
		'SaveFileDialogExportCSV
		'
		Me.SaveFileDialogExportCSV.DefaultExt = "csv"
		Me.SaveFileDialogExportCSV.FileName = "Payitems.csv"
		Me.SaveFileDialogExportCSV.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*"
		'
		'ToolStripSeparator16
		'
		Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
		Me.ToolStripSeparator16.Size = New System.Drawing.Size(6, 6)
		'
		'PanelAttributesOn
		'
		Me.PanelAttributesOn.Controls.Add(Me.ToolStripContainer1)
		Me.PanelAttributesOn.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PanelAttributesOn.Location = New System.Drawing.Point(0, 0)
		Me.PanelAttributesOn.Margin = New System.Windows.Forms.Padding(0)
		Me.PanelAttributesOn.Name = "PanelAttributesOn"
		Me.PanelAttributesOn.Size = New System.Drawing.Size(400, 550)
		Me.PanelAttributesOn.TabIndex = 14
		'
		'SaveFileDialogExportPayitems
		'
		Me.SaveFileDialogExportPayitems.DefaultExt = "xml"
		Me.SaveFileDialogExportPayitems.FileName = "AECMERGE-Export.xml"
		Me.SaveFileDialogExportPayitems.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
		'
		'ToolStripButton1
		'
		Me.ToolStripButton1.Name = "ToolStripButton1"
		Me.ToolStripButton1.Size = New System.Drawing.Size(23, 23)
		'
		'ToolStripButton2
		'
		Me.ToolStripButton2.Name = "ToolStripButton2"
		Me.ToolStripButton2.Size = New System.Drawing.Size(23, 23)
		'
		'UCEntityManager
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.PanelAttributesOn)
		Me.Margin = New System.Windows.Forms.Padding(0)
		Me.Name = "UCEntityManager"
		Me.Size = New System.Drawing.Size(400, 550)
		Me.ContextMenuStripTreeViewPayitem.ResumeLayout(False)
		Me.ContextMenuStripListViewPayitem.ResumeLayout(False)
		Me.ToolStripMain.ResumeLayout(False)
		Me.ToolStripMain.PerformLayout()
		Me.ToolStripDraw.ResumeLayout(False)
		Me.ToolStripDraw.PerformLayout()
		Me.ToolStripContainer1.BottomToolStripPanel.ResumeLayout(False)
		Me.ToolStripContainer1.BottomToolStripPanel.PerformLayout()
		Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
		Me.ToolStripContainer1.TopToolStripPanel.ResumeLayout(False)
		Me.ToolStripContainer1.TopToolStripPanel.PerformLayout()
		Me.ToolStripContainer1.ResumeLayout(False)
		Me.ToolStripContainer1.PerformLayout()
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel1.ResumeLayout(False)
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel1.PerformLayout()
		Me.SplitContainerMainPayitemCategoriesAndListView.Panel2.ResumeLayout(False)
		CType(Me.SplitContainerMainPayitemCategoriesAndListView, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SplitContainerMainPayitemCategoriesAndListView.ResumeLayout(False)
		Me.TabControl1.ResumeLayout(False)
		Me.TabPageCategories.ResumeLayout(False)
		Me.TabPageXData.ResumeLayout(False)
		Me.ContextMenuStripEntityPayItems.ResumeLayout(False)
		Me.TabPageSelected.ResumeLayout(False)
		Me.TabPageSelected.PerformLayout()
		Me.ContextMenuStripSelectedPayItems.ResumeLayout(False)
		Me.TabPageAlignments.ResumeLayout(False)
		Me.Panel1.ResumeLayout(False)
		Me.Panel1.PerformLayout()
		Me.ToolStripContainer2.ContentPanel.ResumeLayout(False)
		Me.ToolStripContainer2.TopToolStripPanel.ResumeLayout(False)
		Me.ToolStripContainer2.TopToolStripPanel.PerformLayout()
		Me.ToolStripContainer2.ResumeLayout(False)
		Me.ToolStripContainer2.PerformLayout()
		Me.ToolStripSearch.ResumeLayout(False)
		Me.ToolStripSearch.PerformLayout()
		Me.PanelAttributesOn.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub


End Class
End Namespace

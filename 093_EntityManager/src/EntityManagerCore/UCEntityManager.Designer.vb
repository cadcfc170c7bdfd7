Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(UCEntityManager))
        Me.OpenFileDialogPayitemsDatabase = New OpenFileDialog()
        Me.ContextMenuStripTreeViewPayitem = New ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemAddFavorites = New ToolStripMenuItem()
        Me.ExpandSelectedToolStripMenuItem = New ToolStripMenuItem()
        Me.CollapseSelectedToolStripMenuItem = New ToolStripMenuItem()
        Me.CollapseToComponentsToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New ToolStripSeparator()
        Me.ExpandAllToolStripMenuItem = New ToolStripMenuItem()
        Me.ImageListEntity = New ImageList(Me.components)
        Me.ContextMenuStripListViewPayitem = New ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemSelectedPayItemsListActive = New ToolStripMenuItem()
        Me.ToolStripSeparatorSelectedPayItemsListisActive = New ToolStripSeparator()
        Me.ToolStripMenuItemPlacementMode = New ToolStripMenuItem()
        Me.ToolStripMenuItemPlaceBlockGroup = New ToolStripMenuItem()
        Me.ToolStripMenuItemPavementMarkingTool = New ToolStripMenuItem()
        Me.ToolStripMenuItemSetLayerOnly = New ToolStripMenuItem()
        Me.ToolStripSeparatorPlacement = New ToolStripSeparator()
        Me.ToolStripMenuItemAssignPayitem = New ToolStripMenuItem()
        Me.ToolStripMenuItemAssignPayitemToArea = New ToolStripMenuItem()
        Me.ToolStripMenuItemRemovePayItemFromEntities = New ToolStripMenuItem()
        Me.ToolStripSeparatorAssign = New ToolStripSeparator()
        Me.ToolStripMenuItemAddFavorites2 = New ToolStripMenuItem()
        Me.ToolStripMenuItemSelect = New ToolStripMenuItem()
        Me.ToolStripSeparatorAdd = New ToolStripSeparator()
        Me.ToolStripMenuItemAlternate = New ToolStripMenuItem()
        Me.ToolStripSeparatorAlternate = New ToolStripSeparator()
        Me.ToolStripMenuItemInsert = New ToolStripMenuItem()
        Me.ToolStripMenuItemEdit = New ToolStripMenuItem()
        Me.ToolStripSeparatorExport = New ToolStripSeparator()
        Me.ToolStripMenuItemExport = New ToolStripMenuItem()
        Me.ToolStripMenuItemDelete = New ToolStripMenuItem()
        Me.ToolStripMain = New ToolStrip()
        Me.FavoritesToolStripDropDownButton = New ToolStripDropDownButton()
        Me.AddToFavoritesToolStripMenuItem = New ToolStripMenuItem()
        Me.RemoveFromFavoritesToolStripMenuItem = New ToolStripMenuItem()
        Me.SelectItemToRemoveToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripSeparator1 = New ToolStripSeparator()
        Me.ToolStripSeparator2 = New ToolStripSeparator()
        Me.OrganizeFavoritesToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripSeparatorBeginFavorites = New ToolStripSeparator()
        Me.ToolStripSeparator11 = New ToolStripSeparator()
        Me.ToolStripTextBoxFilter = New ToolStripTextBox()
        Me.ToolStripButtonPayitemFilter = New ToolStripSplitButton()
        Me.ReapplyToolStripMenuItem = New ToolStripMenuItem()
        Me.ClearToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripTextBoxSearch = New ToolStripTextBox()
        Me.ToolStripButtonSearch = New ToolStripButton()
        Me.ToolStripSeparator12 = New ToolStripSeparator()
        Me.ToolStripDraw = New ToolStrip()
        Me.ToolStripButtonDrawLine = New ToolStripButton()
        Me.ToolStripButtonDrawPolyline = New ToolStripButton()
        Me.ToolStripButtonDrawPolygon = New ToolStripButton()
        Me.ToolStripButtonDrawRectangle = New ToolStripButton()
        Me.ToolStripButtonDrawArc = New ToolStripButton()
        Me.ToolStripButtonDrawCircle = New ToolStripButton()
        Me.ToolStripButtonDrawEllipse = New ToolStripButton()
        Me.ToolStripButtonDrawEllipseArc = New ToolStripButton()
        Me.ToolStripButtonOffset = New ToolStripButton()
        Me.ToolStripButtonMLine = New ToolStripButton()
        Me.ToolStripButtonDrawSpline = New ToolStripButton()
        Me.ToolStripButtonInsertBlock = New ToolStripButton()
        Me.ToolStripContainer1 = New ToolStripContainer()
        Me.SplitContainerMainPayitemCategoriesAndListView = New SplitContainer()
        Me.TabControl1 = New TabControl()
        Me.TabPageCategories = New TabPage()
        Me.TreeViewPayitems = New TreeView()
        Me.TabPageXData = New TabPage()
        Me.ListViewProperties = New ListView()
        Me.ColumnHeaderName = New ColumnHeader()
        Me.ColumnHeaderValue = New ColumnHeader()
        Me.ContextMenuStripEntityPayItems = New ContextMenuStrip(Me.components)
        Me.SelectPayItemsToolStripMenuItem = New ToolStripMenuItem()
        Me.ComboBoxRegAppNames = New ComboBox()
        Me.TabPageSelected = New TabPage()
        Me.ListViewSelectedPayitems = New ListView()
        Me.ColumnHeader1 = New ColumnHeader()
        Me.ColumnHeader2 = New ColumnHeader()
        Me.ContextMenuStripSelectedPayItems = New ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemAppendsPayItems = New ToolStripMenuItem()
        Me.ToolStripMenuItemReplacePayItems = New ToolStripMenuItem()
        Me.ToolStripSeparator5 = New ToolStripSeparator()
        Me.ToolStripMenuItemMoveTop = New ToolStripMenuItem()
        Me.ToolStripMenuItemMoveUp = New ToolStripMenuItem()
        Me.ToolStripMenuItemMoveDown = New ToolStripMenuItem()
        Me.ToolStripSeparator13 = New ToolStripSeparator()
        Me.ToolStripMenuItemRemovePayitem = New ToolStripMenuItem()
        Me.ClearListToolStripMenuItem = New ToolStripMenuItem()
        Me.CheckBoxDrawWithCheckedPayItems = New CheckBox()
        Me.TabPageAlignments = New TabPage()
        Me.TreeViewAlignments = New TreeView()
        Me.ImageListAlignments = New ImageList(Me.components)
        Me.Panel1 = New Panel()
        Me.LabelAlignmentSelection = New Label()
        Me.Label2 = New Label()
        Me.ButtonRefreshAlignments = New Button()
        Me.ComboBoxAlignmentSelection = New ComboBox()
        Me.ButtonSelectAlignment = New Button()
        Me.TextBoxDatabasePath = New TextBox()
        Me.ToolStripContainer2 = New ToolStripContainer()
        Me.ListViewPayitems = New ListView()
        Me.ListViewFilteredPayitems = New ListView()
        Me.ToolStripSearch = New ToolStrip()
        Me.ToolStripDropDownButtonFile = New ToolStripDropDownButton()
        Me.ToolStripMenuItemOpenPayitemDatabase = New ToolStripMenuItem()
        Me.ToolStripMenuItemSavePayitemDatabase = New ToolStripMenuItem()
        Me.ToolStripMenuItemSaveAsPayitemDatabase = New ToolStripMenuItem()
        Me.ToolStripSeparator22 = New ToolStripSeparator()
        Me.ToolStripMenuItemRecentFiles = New ToolStripMenuItem()
        Me.ToolStripMenuItemExportPayitems = New ToolStripMenuItem()
        Me.ToolStripSeparator23 = New ToolStripSeparator()
        Me.ToolStripMenuItemImportDefault = New ToolStripMenuItem()
        Me.ToolStripDropDownButtonView = New ToolStripDropDownButton()
        Me.ShowCategoriesToolStripMenuItem = New ToolStripMenuItem()
        Me.HideCategoriesToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripSeparator3 = New ToolStripSeparator()
        Me.HorizontalViewToolStripMenuItem = New ToolStripMenuItem()
        Me.ShowDraftingItemsToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripSeparator8 = New ToolStripSeparator()
        Me.ToolStripButtonIdentifyPayitems = New ToolStripButton()
        Me.ToolStripSeparatorID = New ToolStripSeparator()
        Me.ToolStripButtonAppendsPayitems = New ToolStripButton()
        Me.ToolStripButtonReplacePayitems = New ToolStripButton()
        Me.ToolStripButtonFillRegion1 = New ToolStripButton()
        Me.ToolStripButtonRemovesPayitems = New ToolStripButton()
        Me.ToolStripButtonEditPayItems = New ToolStripButton()
        Me.ToolStripButtonMatchProp = New ToolStripButton()
        Me.ToolStripSeparator17 = New ToolStripSeparator()
        Me.ToolStripSplitButtonLabelEntity = New ToolStripSplitButton()
        Me.ToolStripMenuItemIdentifyAreaFromLabel = New ToolStripMenuItem()
        Me.ToolStripMenuItemIDAreaDelete = New ToolStripMenuItem()
        Me.FindAreaByIDToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripDropDownButtonHighlightOptions = New ToolStripDropDownButton()
        Me.ToolStripMenuItemHighlightObjectsWithPayItems = New ToolStripMenuItem()
        Me.ToolStripMenuItemHighlightObjectsWithoutPayItems = New ToolStripMenuItem()
        Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems = New ToolStripMenuItem()
        Me.ToolStripMenuItemToggleHighlightorShow = New ToolStripMenuItem()
        Me.ToolStripMenuItemClearHighlight = New ToolStripMenuItem()
        Me.ToolStripSeparator10 = New ToolStripSeparator()
        Me.ToolStripMenuItemSelectEntities = New ToolStripMenuItem()
        Me.ToolStripSeparator19 = New ToolStripSeparator()
        Me.ToolStripDropDownButtonTools = New ToolStripDropDownButton()
        Me.ToolStripMenuItemShowLayerWarning = New ToolStripMenuItem()
        Me.ToolStripMenuItemShowDrawingTools = New ToolStripMenuItem()
        Me.ToolStripMenuItemShowToolstripsTooltips = New ToolStripMenuItem()
        Me.ToolStripMenuItemShowObjectProperties = New ToolStripMenuItem()
        Me.ToolStripSeparator4 = New ToolStripSeparator()
        Me.ToolStripMenuItemTestBlocks = New ToolStripMenuItem()
        Me.ToolStripMenuItemTestLayers = New ToolStripMenuItem()
        Me.PayItemExceptionsToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripSeparator14 = New ToolStripSeparator()
        Me.ToolStripMenuItemVerifyEnvironment = New ToolStripMenuItem()
        Me.ToolStripSeparator21 = New ToolStripSeparator()
        Me.ToolStripMenuItemOptions = New ToolStripMenuItem()
        Me.ToolStripMenuItemDebug = New ToolStripMenuItem()
        Me.ToolStripDropDownButtonHelp = New ToolStripDropDownButton()
        Me.ReadmeToolStripMenuItem = New ToolStripMenuItem()
        Me.LogFileToolStripMenuItem = New ToolStripMenuItem()
        Me.ReferenceGuideToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripSeparator15 = New ToolStripSeparator()
        Me.AboutToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripButtonShowProperties = New ToolStripButton()
        Me.ToolStripButtonAddToSelected = New ToolStripButton()
        Me.ToolStripMenuItem5 = New ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New ToolStripMenuItem()
        Me.ToolStripSeparator6 = New ToolStripSeparator()
        Me.ToolStripSeparator7 = New ToolStripSeparator()
        Me.ColorDialog1 = New ColorDialog()
        Me.ContextMenuStripHelp = New ContextMenuStrip(Me.components)
        Me.ToolTipsGeneral = New ToolTip(Me.components)
        Me.OpenFileDialogPayitemsCustomDatabase = New OpenFileDialog()
        Me.SaveFileDialogPayitemsCustomDatabase = New SaveFileDialog()
        Me.SaveFileDialogExportCSV = New SaveFileDialog()
        Me.ToolStripSeparator16 = New ToolStripSeparator()
        Me.PanelAttributesOn = New Panel()
        Me.SaveFileDialogExportPayitems = New SaveFileDialog()
        Me.ToolStripButton1 = New ToolStripButton()
        Me.ToolStripButton2 = New ToolStripButton()
        Me.ContextMenuStripTreeViewPayitem.SuspendLayout()
        Me.ContextMenuStripListViewPayitem.SuspendLayout()
        Me.ToolStripMain.SuspendLayout()
        Me.ToolStripDraw.SuspendLayout()
        Me.ToolStripContainer1.BottomToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        CType(Me.SplitContainerMainPayitemCategoriesAndListView, ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ContextMenuStripTreeViewPayitem.Items.AddRange(New ToolStripItem() {Me.ToolStripMenuItemAddFavorites, Me.ExpandSelectedToolStripMenuItem, Me.CollapseSelectedToolStripMenuItem, Me.CollapseToComponentsToolStripMenuItem, Me.ToolStripMenuItem1, Me.ExpandAllToolStripMenuItem})
        Me.ContextMenuStripTreeViewPayitem.Name = "ContextMenuStripTreeViewEntity"
        Me.ContextMenuStripTreeViewPayitem.Size = New Size(206, 120)
        '
        'ToolStripMenuItemAddFavorites
        '
        Me.ToolStripMenuItemAddFavorites.Name = "ToolStripMenuItemAddFavorites"
        Me.ToolStripMenuItemAddFavorites.Size = New Size(205, 22)
        Me.ToolStripMenuItemAddFavorites.Text = "Add to Favorites"
        '
        'ExpandSelectedToolStripMenuItem
        '
        Me.ExpandSelectedToolStripMenuItem.Image = My.Resources.Resources.Expand
        Me.ExpandSelectedToolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None
        Me.ExpandSelectedToolStripMenuItem.Name = "ExpandSelectedToolStripMenuItem"
        Me.ExpandSelectedToolStripMenuItem.Size = New Size(205, 22)
        Me.ExpandSelectedToolStripMenuItem.Text = "Expand Selected"
        '
        'CollapseSelectedToolStripMenuItem
        '
        Me.CollapseSelectedToolStripMenuItem.Image = My.Resources.Resources.Collapse
        Me.CollapseSelectedToolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None
        Me.CollapseSelectedToolStripMenuItem.Name = "CollapseSelectedToolStripMenuItem"
        Me.CollapseSelectedToolStripMenuItem.Size = New Size(205, 22)
        Me.CollapseSelectedToolStripMenuItem.Text = "Collapse Selected"
        '
        'CollapseToComponentsToolStripMenuItem
        '
        Me.CollapseToComponentsToolStripMenuItem.Name = "CollapseToComponentsToolStripMenuItem"
        Me.CollapseToComponentsToolStripMenuItem.Size = New Size(205, 22)
        Me.CollapseToComponentsToolStripMenuItem.Text = "Collapse to Components"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New Size(202, 6)
        '
        'ExpandAllToolStripMenuItem
        '
        Me.ExpandAllToolStripMenuItem.Name = "ExpandAllToolStripMenuItem"
        Me.ExpandAllToolStripMenuItem.Size = New Size(205, 22)
        Me.ExpandAllToolStripMenuItem.Text = "Expand All"
        '
        'ImageListEntity
        '
        Me.ImageListEntity.ImageStream = CType(resources.GetObject("ImageListEntity.ImageStream"), ImageListStreamer)
        Me.ImageListEntity.TransparentColor = Color.Transparent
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
        Me.ContextMenuStripListViewPayitem.Items.AddRange(New ToolStripItem() {Me.ToolStripMenuItemSelectedPayItemsListActive, Me.ToolStripSeparatorSelectedPayItemsListisActive, Me.ToolStripMenuItemPlacementMode, Me.ToolStripMenuItemPlaceBlockGroup, Me.ToolStripMenuItemPavementMarkingTool, Me.ToolStripMenuItemSetLayerOnly, Me.ToolStripSeparatorPlacement, Me.ToolStripMenuItemAssignPayitem, Me.ToolStripMenuItemAssignPayitemToArea, Me.ToolStripMenuItemRemovePayItemFromEntities, Me.ToolStripSeparatorAssign, Me.ToolStripMenuItemAddFavorites2, Me.ToolStripMenuItemSelect, Me.ToolStripSeparatorAdd, Me.ToolStripMenuItemAlternate, Me.ToolStripSeparatorAlternate, Me.ToolStripMenuItemInsert, Me.ToolStripMenuItemEdit, Me.ToolStripSeparatorExport, Me.ToolStripMenuItemExport, Me.ToolStripMenuItemDelete})
        Me.ContextMenuStripListViewPayitem.Name = "ContextMenuStripListViewPayitem"
        Me.ContextMenuStripListViewPayitem.Size = New Size(241, 370)
        '
        'ToolStripMenuItemSelectedPayItemsListActive
        '
        Me.ToolStripMenuItemSelectedPayItemsListActive.Name = "ToolStripMenuItemSelectedPayItemsListActive"
        Me.ToolStripMenuItemSelectedPayItemsListActive.Size = New Size(240, 22)
        Me.ToolStripMenuItemSelectedPayItemsListActive.Text = "Selected Pay Items List is Active"
        '
        'ToolStripSeparatorSelectedPayItemsListisActive
        '
        Me.ToolStripSeparatorSelectedPayItemsListisActive.Name = "ToolStripSeparatorSelectedPayItemsListisActive"
        Me.ToolStripSeparatorSelectedPayItemsListisActive.Size = New Size(237, 6)
        '
        'ToolStripMenuItemPlacementMode
        '
        Me.ToolStripMenuItemPlacementMode.Image = My.Resources.Resources.Line
        Me.ToolStripMenuItemPlacementMode.Name = "ToolStripMenuItemPlacementMode"
        Me.ToolStripMenuItemPlacementMode.Size = New Size(240, 22)
        Me.ToolStripMenuItemPlacementMode.Text = "PlacementMode"
        Me.ToolStripMenuItemPlacementMode.ToolTipText = "Create design objects with selected pay item(s) data."
        '
        'ToolStripMenuItemPlaceBlockGroup
        '
        Me.ToolStripMenuItemPlaceBlockGroup.Image = My.Resources.Resources.InsertBlock
        Me.ToolStripMenuItemPlaceBlockGroup.Name = "ToolStripMenuItemPlaceBlockGroup"
        Me.ToolStripMenuItemPlaceBlockGroup.Size = New Size(240, 22)
        Me.ToolStripMenuItemPlaceBlockGroup.Text = "Place Block &Group"
        Me.ToolStripMenuItemPlaceBlockGroup.ToolTipText = "Run Place Block Group tool."
        '
        'ToolStripMenuItemPavementMarkingTool
        '
        Me.ToolStripMenuItemPavementMarkingTool.Image = My.Resources.Resources.PavementMarking
        Me.ToolStripMenuItemPavementMarkingTool.Name = "ToolStripMenuItemPavementMarkingTool"
        Me.ToolStripMenuItemPavementMarkingTool.Size = New Size(240, 22)
        Me.ToolStripMenuItemPavementMarkingTool.Text = "Place Pavement &Marking"
        Me.ToolStripMenuItemPavementMarkingTool.ToolTipText = "Run Place Pavement Marking tool."
        '
        'ToolStripMenuItemSetLayerOnly
        '
        Me.ToolStripMenuItemSetLayerOnly.Image = My.Resources.Resources.SetLayer
        Me.ToolStripMenuItemSetLayerOnly.Name = "ToolStripMenuItemSetLayerOnly"
        Me.ToolStripMenuItemSetLayerOnly.Size = New Size(240, 22)
        Me.ToolStripMenuItemSetLayerOnly.Text = "Set Layer Only"
        '
        'ToolStripSeparatorPlacement
        '
        Me.ToolStripSeparatorPlacement.Name = "ToolStripSeparatorPlacement"
        Me.ToolStripSeparatorPlacement.Size = New Size(237, 6)
        '
        'ToolStripMenuItemAssignPayitem
        '
        Me.ToolStripMenuItemAssignPayitem.Image = My.Resources.Resources.AssignPayitems
        Me.ToolStripMenuItemAssignPayitem.Name = "ToolStripMenuItemAssignPayitem"
        Me.ToolStripMenuItemAssignPayitem.Size = New Size(240, 22)
        Me.ToolStripMenuItemAssignPayitem.Text = "Assign &Pay Item"
        Me.ToolStripMenuItemAssignPayitem.ToolTipText = "Assign selected pay item(s) or design data to object(s)."
        '
        'ToolStripMenuItemAssignPayitemToArea
        '
        Me.ToolStripMenuItemAssignPayitemToArea.Image = My.Resources.Resources.AssignArea
        Me.ToolStripMenuItemAssignPayitemToArea.Name = "ToolStripMenuItemAssignPayitemToArea"
        Me.ToolStripMenuItemAssignPayitemToArea.Size = New Size(240, 22)
        Me.ToolStripMenuItemAssignPayitemToArea.Text = "Assign Pay Item to &Area"
        Me.ToolStripMenuItemAssignPayitemToArea.ToolTipText = "Fill closed region with hatch and attach selected pay item(s)."
        '
        'ToolStripMenuItemRemovePayItemFromEntities
        '
        Me.ToolStripMenuItemRemovePayItemFromEntities.Image = My.Resources.Resources.RemovePayitems
        Me.ToolStripMenuItemRemovePayItemFromEntities.Name = "ToolStripMenuItemRemovePayItemFromEntities"
        Me.ToolStripMenuItemRemovePayItemFromEntities.Size = New Size(240, 22)
        Me.ToolStripMenuItemRemovePayItemFromEntities.Text = "&Remove Pay Item"
        Me.ToolStripMenuItemRemovePayItemFromEntities.ToolTipText = "Remove selected Pay Item from selected entities."
        '
        'ToolStripSeparatorAssign
        '
        Me.ToolStripSeparatorAssign.Name = "ToolStripSeparatorAssign"
        Me.ToolStripSeparatorAssign.Size = New Size(237, 6)
        '
        'ToolStripMenuItemAddFavorites2
        '
        Me.ToolStripMenuItemAddFavorites2.Name = "ToolStripMenuItemAddFavorites2"
        Me.ToolStripMenuItemAddFavorites2.Size = New Size(240, 22)
        Me.ToolStripMenuItemAddFavorites2.Text = "Add To &Favorites"
        Me.ToolStripMenuItemAddFavorites2.ToolTipText = "Add pay item(s) to Favorites list."
        '
        'ToolStripMenuItemSelect
        '
        Me.ToolStripMenuItemSelect.Name = "ToolStripMenuItemSelect"
        Me.ToolStripMenuItemSelect.Size = New Size(240, 22)
        Me.ToolStripMenuItemSelect.Text = "Add To &Selected"
        Me.ToolStripMenuItemSelect.ToolTipText = "Add pay item(s) to Selected Payitems list."
        '
        'ToolStripSeparatorAdd
        '
        Me.ToolStripSeparatorAdd.Name = "ToolStripSeparatorAdd"
        Me.ToolStripSeparatorAdd.Size = New Size(237, 6)
        '
        'ToolStripMenuItemAlternate
        '
        Me.ToolStripMenuItemAlternate.Image = My.Resources.Resources.Search
        Me.ToolStripMenuItemAlternate.Name = "ToolStripMenuItemAlternate"
        Me.ToolStripMenuItemAlternate.Size = New Size(240, 22)
        Me.ToolStripMenuItemAlternate.Text = "Alternate &Category"
        Me.ToolStripMenuItemAlternate.ToolTipText = "Goto pay item found in alternate category."
        '
        'ToolStripSeparatorAlternate
        '
        Me.ToolStripSeparatorAlternate.Name = "ToolStripSeparatorAlternate"
        Me.ToolStripSeparatorAlternate.Size = New Size(237, 6)
        '
        'ToolStripMenuItemInsert
        '
        Me.ToolStripMenuItemInsert.Name = "ToolStripMenuItemInsert"
        Me.ToolStripMenuItemInsert.Size = New Size(240, 22)
        Me.ToolStripMenuItemInsert.Text = "&Insert Pay Item Data"
        Me.ToolStripMenuItemInsert.ToolTipText = "Copy/Insert new pay item record(s) into database."
        '
        'ToolStripMenuItemEdit
        '
        Me.ToolStripMenuItemEdit.Image = My.Resources.Resources.EditPayitems
        Me.ToolStripMenuItemEdit.Name = "ToolStripMenuItemEdit"
        Me.ToolStripMenuItemEdit.Size = New Size(240, 22)
        Me.ToolStripMenuItemEdit.Text = "&Edit Pay Item Data"
        Me.ToolStripMenuItemEdit.ToolTipText = "Edit selected pay item data."
        '
        'ToolStripSeparatorExport
        '
        Me.ToolStripSeparatorExport.Name = "ToolStripSeparatorExport"
        Me.ToolStripSeparatorExport.Size = New Size(237, 6)
        '
        'ToolStripMenuItemExport
        '
        Me.ToolStripMenuItemExport.Name = "ToolStripMenuItemExport"
        Me.ToolStripMenuItemExport.Size = New Size(240, 22)
        Me.ToolStripMenuItemExport.Text = "E&xport"
        Me.ToolStripMenuItemExport.ToolTipText = "Export filtered list to file in CSV format."
        '
        'ToolStripMenuItemDelete
        '
        Me.ToolStripMenuItemDelete.Image = My.Resources.Resources.Delete
        Me.ToolStripMenuItemDelete.ImageScaling = ToolStripItemImageScaling.None
        Me.ToolStripMenuItemDelete.Name = "ToolStripMenuItemDelete"
        Me.ToolStripMenuItemDelete.Size = New Size(240, 22)
        Me.ToolStripMenuItemDelete.Text = "&Delete"
        Me.ToolStripMenuItemDelete.ToolTipText = "Delete selected pay item(s)."
        '
        'ToolStripMain
        '
        Me.ToolStripMain.BackColor = Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ToolStripMain.Dock = DockStyle.None
        Me.ToolStripMain.Items.AddRange(New ToolStripItem() {Me.FavoritesToolStripDropDownButton, Me.ToolStripSeparator11, Me.ToolStripTextBoxFilter, Me.ToolStripButtonPayitemFilter, Me.ToolStripTextBoxSearch, Me.ToolStripButtonSearch, Me.ToolStripSeparator12})
        Me.ToolStripMain.Location = New Point(3, 0)
        Me.ToolStripMain.Name = "ToolStripMain"
        Me.ToolStripMain.Size = New Size(362, 25)
        Me.ToolStripMain.TabIndex = 1
        Me.ToolStripMain.Text = "Main Toolbar"
        '
        'FavoritesToolStripDropDownButton
        '
        Me.FavoritesToolStripDropDownButton.AutoToolTip = False
        Me.FavoritesToolStripDropDownButton.DisplayStyle = ToolStripItemDisplayStyle.Text
        Me.FavoritesToolStripDropDownButton.DropDownItems.AddRange(New ToolStripItem() {Me.AddToFavoritesToolStripMenuItem, Me.RemoveFromFavoritesToolStripMenuItem, Me.ToolStripSeparator2, Me.OrganizeFavoritesToolStripMenuItem, Me.ToolStripSeparatorBeginFavorites})
        Me.FavoritesToolStripDropDownButton.ImageTransparentColor = Color.Magenta
        Me.FavoritesToolStripDropDownButton.Name = "FavoritesToolStripDropDownButton"
        Me.FavoritesToolStripDropDownButton.Size = New Size(67, 22)
        Me.FavoritesToolStripDropDownButton.Text = "&Favorites"
        '
        'AddToFavoritesToolStripMenuItem
        '
        Me.AddToFavoritesToolStripMenuItem.Name = "AddToFavoritesToolStripMenuItem"
        Me.AddToFavoritesToolStripMenuItem.Size = New Size(196, 22)
        Me.AddToFavoritesToolStripMenuItem.Text = "&Add to Favorites"
        '
        'RemoveFromFavoritesToolStripMenuItem
        '
        Me.RemoveFromFavoritesToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {Me.SelectItemToRemoveToolStripMenuItem, Me.ToolStripSeparator1})
        Me.RemoveFromFavoritesToolStripMenuItem.Image = My.Resources.Resources.Delete
        Me.RemoveFromFavoritesToolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None
        Me.RemoveFromFavoritesToolStripMenuItem.Name = "RemoveFromFavoritesToolStripMenuItem"
        Me.RemoveFromFavoritesToolStripMenuItem.Size = New Size(196, 22)
        Me.RemoveFromFavoritesToolStripMenuItem.Text = "&Remove from Favorites"
        '
        'SelectItemToRemoveToolStripMenuItem
        '
        Me.SelectItemToRemoveToolStripMenuItem.Name = "SelectItemToRemoveToolStripMenuItem"
        Me.SelectItemToRemoveToolStripMenuItem.Size = New Size(192, 22)
        Me.SelectItemToRemoveToolStripMenuItem.Text = "&Select Item to Remove"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New Size(189, 6)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New Size(193, 6)
        '
        'OrganizeFavoritesToolStripMenuItem
        '
        Me.OrganizeFavoritesToolStripMenuItem.Image = My.Resources.Resources.Organize
        Me.OrganizeFavoritesToolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None
        Me.OrganizeFavoritesToolStripMenuItem.Name = "OrganizeFavoritesToolStripMenuItem"
        Me.OrganizeFavoritesToolStripMenuItem.Size = New Size(196, 22)
        Me.OrganizeFavoritesToolStripMenuItem.Text = "&Organize Favorites..."
        '
        'ToolStripSeparatorBeginFavorites
        '
        Me.ToolStripSeparatorBeginFavorites.Name = "ToolStripSeparatorBeginFavorites"
        Me.ToolStripSeparatorBeginFavorites.Size = New Size(193, 6)
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New Size(6, 25)
        '
        'ToolStripTextBoxFilter
        '
        Me.ToolStripTextBoxFilter.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        Me.ToolStripTextBoxFilter.AutoCompleteSource = AutoCompleteSource.CustomSource
        Me.ToolStripTextBoxFilter.AutoSize = False
        Me.ToolStripTextBoxFilter.BackColor = Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.ToolStripTextBoxFilter.BorderStyle = BorderStyle.None
        Me.ToolStripTextBoxFilter.Margin = New Padding(2, 0, 2, 0)
        Me.ToolStripTextBoxFilter.Name = "ToolStripTextBoxFilter"
        Me.ToolStripTextBoxFilter.Size = New Size(107, 25)
        Me.ToolStripTextBoxFilter.Text = "Text filter"
        Me.ToolStripTextBoxFilter.ToolTipText = "Text filter for pay items"
        '
        'ToolStripButtonPayitemFilter
        '
        Me.ToolStripButtonPayitemFilter.AutoToolTip = False
        Me.ToolStripButtonPayitemFilter.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonPayitemFilter.DropDownItems.AddRange(New ToolStripItem() {Me.ReapplyToolStripMenuItem, Me.ClearToolStripMenuItem})
        Me.ToolStripButtonPayitemFilter.Image = My.Resources.Resources.Filter
        Me.ToolStripButtonPayitemFilter.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonPayitemFilter.Name = "ToolStripButtonPayitemFilter"
        Me.ToolStripButtonPayitemFilter.Size = New Size(32, 22)
        '
        'ReapplyToolStripMenuItem
        '
        Me.ReapplyToolStripMenuItem.Image = My.Resources.Resources.ReapplyFilter
        Me.ReapplyToolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None
        Me.ReapplyToolStripMenuItem.Name = "ReapplyToolStripMenuItem"
        Me.ReapplyToolStripMenuItem.Size = New Size(116, 22)
        Me.ReapplyToolStripMenuItem.Text = "&Reapply"
        '
        'ClearToolStripMenuItem
        '
        Me.ClearToolStripMenuItem.Image = My.Resources.Resources.ClearFilter
        Me.ClearToolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None
        Me.ClearToolStripMenuItem.Name = "ClearToolStripMenuItem"
        Me.ClearToolStripMenuItem.Size = New Size(116, 22)
        Me.ClearToolStripMenuItem.Text = "&Clear"
        '
        'ToolStripTextBoxSearch
        '
        Me.ToolStripTextBoxSearch.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        Me.ToolStripTextBoxSearch.AutoCompleteSource = AutoCompleteSource.CustomSource
        Me.ToolStripTextBoxSearch.AutoSize = False
        Me.ToolStripTextBoxSearch.BackColor = Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.ToolStripTextBoxSearch.BorderStyle = BorderStyle.None
        Me.ToolStripTextBoxSearch.Margin = New Padding(2, 0, 2, 0)
        Me.ToolStripTextBoxSearch.Name = "ToolStripTextBoxSearch"
        Me.ToolStripTextBoxSearch.Size = New Size(107, 25)
        Me.ToolStripTextBoxSearch.Text = "Pay item to find"
        Me.ToolStripTextBoxSearch.ToolTipText = "Enter pay item to find"
        '
        'ToolStripButtonSearch
        '
        Me.ToolStripButtonSearch.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonSearch.Image = My.Resources.Resources.Search
        Me.ToolStripButtonSearch.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonSearch.Name = "ToolStripButtonSearch"
        Me.ToolStripButtonSearch.Size = New Size(23, 22)
        Me.ToolStripButtonSearch.Text = "Search for next occurrence"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New Size(6, 25)
        Me.ToolStripSeparator12.Visible = False
        '
        'ToolStripDraw
        '
        Me.ToolStripDraw.AllowItemReorder = True
        Me.ToolStripDraw.BackColor = Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ToolStripDraw.Dock = DockStyle.None
        Me.ToolStripDraw.Items.AddRange(New ToolStripItem() {Me.ToolStripButtonDrawLine, Me.ToolStripButtonDrawPolyline, Me.ToolStripButtonDrawPolygon, Me.ToolStripButtonDrawRectangle, Me.ToolStripButtonDrawArc, Me.ToolStripButtonDrawCircle, Me.ToolStripButtonDrawEllipse, Me.ToolStripButtonDrawEllipseArc, Me.ToolStripButtonOffset, Me.ToolStripButtonMLine, Me.ToolStripButtonDrawSpline, Me.ToolStripButtonInsertBlock})
        Me.ToolStripDraw.Location = New Point(3, 0)
        Me.ToolStripDraw.Name = "ToolStripDraw"
        Me.ToolStripDraw.Size = New Size(319, 25)
        Me.ToolStripDraw.TabIndex = 2
        Me.ToolStripDraw.Text = "Draw under influence"
        '
        'ToolStripButtonDrawLine
        '
        Me.ToolStripButtonDrawLine.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDrawLine.Image = My.Resources.Resources.Line
        Me.ToolStripButtonDrawLine.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonDrawLine.Name = "ToolStripButtonDrawLine"
        Me.ToolStripButtonDrawLine.Size = New Size(23, 22)
        Me.ToolStripButtonDrawLine.Text = "Line"
        Me.ToolStripButtonDrawLine.ToolTipText = "Line - Creates straight line segments with selected pay item(s) symbology and dat" &
    "a."
        '
        'ToolStripButtonDrawPolyline
        '
        Me.ToolStripButtonDrawPolyline.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDrawPolyline.Image = My.Resources.Resources.Polyline
        Me.ToolStripButtonDrawPolyline.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonDrawPolyline.Name = "ToolStripButtonDrawPolyline"
        Me.ToolStripButtonDrawPolyline.Size = New Size(23, 22)
        Me.ToolStripButtonDrawPolyline.Text = "Polyline"
        Me.ToolStripButtonDrawPolyline.ToolTipText = "Polyline - Creates a 2D polyline with selected pay item(s) symbology and data."
        '
        'ToolStripButtonDrawPolygon
        '
        Me.ToolStripButtonDrawPolygon.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDrawPolygon.Image = My.Resources.Resources.Polygon
        Me.ToolStripButtonDrawPolygon.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonDrawPolygon.Name = "ToolStripButtonDrawPolygon"
        Me.ToolStripButtonDrawPolygon.Size = New Size(23, 22)
        Me.ToolStripButtonDrawPolygon.Text = "Polygon"
        Me.ToolStripButtonDrawPolygon.ToolTipText = "Polygon - Creates an equilateral closed polyline with selected pay item(s) symbol" &
    "ogy and data."
        '
        'ToolStripButtonDrawRectangle
        '
        Me.ToolStripButtonDrawRectangle.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDrawRectangle.Image = My.Resources.Resources.Rectangle
        Me.ToolStripButtonDrawRectangle.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonDrawRectangle.Name = "ToolStripButtonDrawRectangle"
        Me.ToolStripButtonDrawRectangle.Size = New Size(23, 22)
        Me.ToolStripButtonDrawRectangle.Text = "Rectangle"
        Me.ToolStripButtonDrawRectangle.ToolTipText = "Rectangle - Creates a rectangular polyline with selected pay item(s) symbology an" &
    "d data."
        '
        'ToolStripButtonDrawArc
        '
        Me.ToolStripButtonDrawArc.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDrawArc.Image = My.Resources.Resources.Arc
        Me.ToolStripButtonDrawArc.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonDrawArc.Name = "ToolStripButtonDrawArc"
        Me.ToolStripButtonDrawArc.Size = New Size(23, 22)
        Me.ToolStripButtonDrawArc.Text = "Arc"
        Me.ToolStripButtonDrawArc.ToolTipText = "Arc - Creates an arc using three points with selected pay item(s) symbology and d" &
    "ata."
        '
        'ToolStripButtonDrawCircle
        '
        Me.ToolStripButtonDrawCircle.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDrawCircle.Image = My.Resources.Resources.Circle
        Me.ToolStripButtonDrawCircle.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonDrawCircle.Name = "ToolStripButtonDrawCircle"
        Me.ToolStripButtonDrawCircle.Size = New Size(23, 22)
        Me.ToolStripButtonDrawCircle.Text = "Circle"
        Me.ToolStripButtonDrawCircle.ToolTipText = "Circle - Creates a circle using a center point and a radius with selected pay ite" &
    "m(s) symbology and data."
        '
        'ToolStripButtonDrawEllipse
        '
        Me.ToolStripButtonDrawEllipse.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDrawEllipse.Image = My.Resources.Resources.Ellipse
        Me.ToolStripButtonDrawEllipse.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonDrawEllipse.Name = "ToolStripButtonDrawEllipse"
        Me.ToolStripButtonDrawEllipse.Size = New Size(23, 22)
        Me.ToolStripButtonDrawEllipse.Text = "Ellipse"
        Me.ToolStripButtonDrawEllipse.ToolTipText = "Ellipse - Creates an ellipse or an elliptical arc with selected pay item(s) symbo" &
    "logy and data."
        '
        'ToolStripButtonDrawEllipseArc
        '
        Me.ToolStripButtonDrawEllipseArc.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDrawEllipseArc.Image = My.Resources.Resources.Ellipsearc
        Me.ToolStripButtonDrawEllipseArc.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonDrawEllipseArc.Name = "ToolStripButtonDrawEllipseArc"
        Me.ToolStripButtonDrawEllipseArc.Size = New Size(23, 22)
        Me.ToolStripButtonDrawEllipseArc.Text = "Ellipse Arc"
        Me.ToolStripButtonDrawEllipseArc.ToolTipText = "Ellipse Arc - Creates an elliptical arc with selected pay item(s) symbology and d" &
    "ata."
        '
        'ToolStripButtonOffset
        '
        Me.ToolStripButtonOffset.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonOffset.Image = My.Resources.Resources.Offset
        Me.ToolStripButtonOffset.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonOffset.Name = "ToolStripButtonOffset"
        Me.ToolStripButtonOffset.Size = New Size(23, 22)
        Me.ToolStripButtonOffset.Text = "Offset"
        Me.ToolStripButtonOffset.ToolTipText = "Offset - Copies object(s), replaces symbology with selected pay item(s) symbology" &
    " and data."
        '
        'ToolStripButtonMLine
        '
        Me.ToolStripButtonMLine.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonMLine.Image = My.Resources.Resources.Mline
        Me.ToolStripButtonMLine.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonMLine.Name = "ToolStripButtonMLine"
        Me.ToolStripButtonMLine.Size = New Size(23, 22)
        Me.ToolStripButtonMLine.Text = "MLine"
        Me.ToolStripButtonMLine.ToolTipText = "MLine - Creates multi-line segments with selected pay item(s) symbology and data." &
    ""
        '
        'ToolStripButtonDrawSpline
        '
        Me.ToolStripButtonDrawSpline.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDrawSpline.Image = My.Resources.Resources.Spline
        Me.ToolStripButtonDrawSpline.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonDrawSpline.Name = "ToolStripButtonDrawSpline"
        Me.ToolStripButtonDrawSpline.Size = New Size(23, 22)
        Me.ToolStripButtonDrawSpline.Text = "Spline"
        Me.ToolStripButtonDrawSpline.ToolTipText = "Spline - Creates a smooth curve that passes through or near specified points with" &
    " selected pay item(s) symbology and data."
        Me.ToolStripButtonDrawSpline.Visible = False
        '
        'ToolStripButtonInsertBlock
        '
        Me.ToolStripButtonInsertBlock.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonInsertBlock.Image = My.Resources.Resources.InsertBlock
        Me.ToolStripButtonInsertBlock.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonInsertBlock.Name = "ToolStripButtonInsertBlock"
        Me.ToolStripButtonInsertBlock.Size = New Size(23, 22)
        Me.ToolStripButtonInsertBlock.Text = "Insert Block"
        Me.ToolStripButtonInsertBlock.ToolTipText = "Insert Block - Inserts a block into the current drawing with selected pay item(s)" &
    " symbology and data."
        '
        'ToolStripContainer1
        '
        Me.ToolStripContainer1.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) Or AnchorStyles.Left) Or AnchorStyles.Right), AnchorStyles)
        '
        'ToolStripContainer1.BottomToolStripPanel
        '
        Me.ToolStripContainer1.BottomToolStripPanel.BackColor = Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ToolStripContainer1.BottomToolStripPanel.Controls.Add(Me.ToolStripDraw)
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.AutoScroll = True
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.SplitContainerMainPayitemCategoriesAndListView)
        Me.ToolStripContainer1.ContentPanel.Size = New Size(395, 494)
        Me.ToolStripContainer1.LeftToolStripPanel.BackColor = Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ToolStripContainer1.Location = New Point(2, 3)
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        Me.ToolStripContainer1.RightToolStripPanel.BackColor = Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ToolStripContainer1.Size = New Size(395, 544)
        Me.ToolStripContainer1.TabIndex = 13
        Me.ToolStripContainer1.Text = "ToolStripContainer1"
        '
        'ToolStripContainer1.TopToolStripPanel
        '
        Me.ToolStripContainer1.TopToolStripPanel.BackColor = Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.ToolStripSearch)
        '
        'SplitContainerMainPayitemCategoriesAndListView
        '
        Me.SplitContainerMainPayitemCategoriesAndListView.BackColor = SystemColors.Control
        Me.SplitContainerMainPayitemCategoriesAndListView.Dock = DockStyle.Fill
        Me.SplitContainerMainPayitemCategoriesAndListView.Location = New Point(0, 0)
        Me.SplitContainerMainPayitemCategoriesAndListView.Name = "SplitContainerMainPayitemCategoriesAndListView"
        Me.SplitContainerMainPayitemCategoriesAndListView.Orientation = Orientation.Horizontal
        '
        'SplitContainerMainPayitemCategoriesAndListView.Panel1
        '
        Me.SplitContainerMainPayitemCategoriesAndListView.Panel1.Controls.Add(Me.TabControl1)
        Me.SplitContainerMainPayitemCategoriesAndListView.Panel1.Controls.Add(Me.TextBoxDatabasePath)
        Me.SplitContainerMainPayitemCategoriesAndListView.Panel1.RightToLeft = RightToLeft.No
        Me.SplitContainerMainPayitemCategoriesAndListView.Panel1MinSize = 160
        '
        'SplitContainerMainPayitemCategoriesAndListView.Panel2
        '
        Me.SplitContainerMainPayitemCategoriesAndListView.Panel2.Controls.Add(Me.ToolStripContainer2)
        Me.SplitContainerMainPayitemCategoriesAndListView.Panel2.RightToLeft = RightToLeft.No
        Me.SplitContainerMainPayitemCategoriesAndListView.Panel2MinSize = 160
        Me.SplitContainerMainPayitemCategoriesAndListView.Size = New Size(395, 494)
        Me.SplitContainerMainPayitemCategoriesAndListView.SplitterDistance = 241
        Me.SplitContainerMainPayitemCategoriesAndListView.TabIndex = 3
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageCategories)
        Me.TabControl1.Controls.Add(Me.TabPageXData)
        Me.TabControl1.Controls.Add(Me.TabPageSelected)
        Me.TabControl1.Controls.Add(Me.TabPageAlignments)
        Me.TabControl1.Dock = DockStyle.Fill
        Me.TabControl1.Location = New Point(0, 20)
        Me.TabControl1.Margin = New Padding(0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Padding = New Point(0, 0)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New Size(395, 221)
        Me.TabControl1.TabIndex = 4
        '
        'TabPageCategories
        '
        Me.TabPageCategories.Controls.Add(Me.TreeViewPayitems)
        Me.TabPageCategories.Location = New Point(4, 22)
        Me.TabPageCategories.Margin = New Padding(0)
        Me.TabPageCategories.Name = "TabPageCategories"
        Me.TabPageCategories.Size = New Size(387, 195)
        Me.TabPageCategories.TabIndex = 0
        Me.TabPageCategories.Text = "Pay Item Categories"
        Me.TabPageCategories.UseVisualStyleBackColor = True
        '
        'TreeViewPayitems
        '
        Me.TreeViewPayitems.ContextMenuStrip = Me.ContextMenuStripTreeViewPayitem
        Me.TreeViewPayitems.Dock = DockStyle.Fill
        Me.TreeViewPayitems.ForeColor = Color.DarkGreen
        Me.TreeViewPayitems.FullRowSelect = True
        Me.TreeViewPayitems.HideSelection = False
        Me.TreeViewPayitems.ImageIndex = 0
        Me.TreeViewPayitems.ImageList = Me.ImageListEntity
        Me.TreeViewPayitems.Location = New Point(0, 0)
        Me.TreeViewPayitems.Margin = New Padding(0)
        Me.TreeViewPayitems.Name = "TreeViewPayitems"
        Me.TreeViewPayitems.SelectedImageIndex = 0
        Me.TreeViewPayitems.ShowLines = False
        Me.TreeViewPayitems.Size = New Size(387, 195)
        Me.TreeViewPayitems.TabIndex = 1
        Me.ToolTipsGeneral.SetToolTip(Me.TreeViewPayitems, "Select category to jump to associated pay items")
        '
        'TabPageXData
        '
        Me.TabPageXData.Controls.Add(Me.ListViewProperties)
        Me.TabPageXData.Controls.Add(Me.ComboBoxRegAppNames)
        Me.TabPageXData.Location = New Point(4, 22)
        Me.TabPageXData.Margin = New Padding(0)
        Me.TabPageXData.Name = "TabPageXData"
        Me.TabPageXData.Size = New Size(387, 195)
        Me.TabPageXData.TabIndex = 1
        Me.TabPageXData.Text = "Entity XData"
        Me.TabPageXData.UseVisualStyleBackColor = True
        '
        'ListViewProperties
        '
        Me.ListViewProperties.AllowDrop = True
        Me.ListViewProperties.Columns.AddRange(New ColumnHeader() {Me.ColumnHeaderName, Me.ColumnHeaderValue})
        Me.ListViewProperties.ContextMenuStrip = Me.ContextMenuStripEntityPayItems
        Me.ListViewProperties.Dock = DockStyle.Fill
        Me.ListViewProperties.ForeColor = Color.DarkGreen
        Me.ListViewProperties.FullRowSelect = True
        Me.ListViewProperties.GridLines = True
        Me.ListViewProperties.HideSelection = False
        Me.ListViewProperties.Location = New Point(0, 21)
        Me.ListViewProperties.MultiSelect = False
        Me.ListViewProperties.Name = "ListViewProperties"
        Me.ListViewProperties.Size = New Size(387, 174)
        Me.ListViewProperties.TabIndex = 2
        Me.ToolTipsGeneral.SetToolTip(Me.ListViewProperties, "Click pay item to edit or right click to select pay items.")
        Me.ListViewProperties.UseCompatibleStateImageBehavior = False
        Me.ListViewProperties.View = View.Details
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
        Me.ContextMenuStripEntityPayItems.Items.AddRange(New ToolStripItem() {Me.SelectPayItemsToolStripMenuItem})
        Me.ContextMenuStripEntityPayItems.Name = "ContextMenuStripEntityPayItems"
        Me.ContextMenuStripEntityPayItems.Size = New Size(160, 26)
        '
        'SelectPayItemsToolStripMenuItem
        '
        Me.SelectPayItemsToolStripMenuItem.Name = "SelectPayItemsToolStripMenuItem"
        Me.SelectPayItemsToolStripMenuItem.Size = New Size(159, 22)
        Me.SelectPayItemsToolStripMenuItem.Text = "Select Pay Items"
        '
        'ComboBoxRegAppNames
        '
        Me.ComboBoxRegAppNames.Dock = DockStyle.Top
        Me.ComboBoxRegAppNames.DropDownStyle = ComboBoxStyle.DropDownList
        Me.ComboBoxRegAppNames.FormattingEnabled = True
        Me.ComboBoxRegAppNames.Location = New Point(0, 0)
        Me.ComboBoxRegAppNames.Name = "ComboBoxRegAppNames"
        Me.ComboBoxRegAppNames.Size = New Size(387, 21)
        Me.ComboBoxRegAppNames.TabIndex = 3
        '
        'TabPageSelected
        '
        Me.TabPageSelected.Controls.Add(Me.ListViewSelectedPayitems)
        Me.TabPageSelected.Controls.Add(Me.CheckBoxDrawWithCheckedPayItems)
        Me.TabPageSelected.Location = New Point(4, 22)
        Me.TabPageSelected.Margin = New Padding(0)
        Me.TabPageSelected.Name = "TabPageSelected"
        Me.TabPageSelected.Size = New Size(387, 195)
        Me.TabPageSelected.TabIndex = 2
        Me.TabPageSelected.Text = "Selected"
        Me.TabPageSelected.UseVisualStyleBackColor = True
        '
        'ListViewSelectedPayitems
        '
        Me.ListViewSelectedPayitems.AllowDrop = True
        Me.ListViewSelectedPayitems.CheckBoxes = True
        Me.ListViewSelectedPayitems.Columns.AddRange(New ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.ListViewSelectedPayitems.ContextMenuStrip = Me.ContextMenuStripSelectedPayItems
        Me.ListViewSelectedPayitems.Dock = DockStyle.Fill
        Me.ListViewSelectedPayitems.ForeColor = Color.DarkGreen
        Me.ListViewSelectedPayitems.FullRowSelect = True
        Me.ListViewSelectedPayitems.GridLines = True
        Me.ListViewSelectedPayitems.HideSelection = False
        Me.ListViewSelectedPayitems.Location = New Point(0, 17)
        Me.ListViewSelectedPayitems.Name = "ListViewSelectedPayitems"
        Me.ListViewSelectedPayitems.Size = New Size(387, 178)
        Me.ListViewSelectedPayitems.TabIndex = 2
        Me.ToolTipsGeneral.SetToolTip(Me.ListViewSelectedPayitems, "Select Pay Items and then right click for options")
        Me.ListViewSelectedPayitems.UseCompatibleStateImageBehavior = False
        Me.ListViewSelectedPayitems.View = View.Details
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
        Me.ContextMenuStripSelectedPayItems.Items.AddRange(New ToolStripItem() {Me.ToolStripMenuItemAppendsPayItems, Me.ToolStripMenuItemReplacePayItems, Me.ToolStripSeparator5, Me.ToolStripMenuItemMoveTop, Me.ToolStripMenuItemMoveUp, Me.ToolStripMenuItemMoveDown, Me.ToolStripSeparator13, Me.ToolStripMenuItemRemovePayitem, Me.ClearListToolStripMenuItem})
        Me.ContextMenuStripSelectedPayItems.Name = "ContextMenuStrip1"
        Me.ContextMenuStripSelectedPayItems.Size = New Size(228, 170)
        '
        'ToolStripMenuItemAppendsPayItems
        '
        Me.ToolStripMenuItemAppendsPayItems.Image = My.Resources.Resources.AssignPayitems
        Me.ToolStripMenuItemAppendsPayItems.Name = "ToolStripMenuItemAppendsPayItems"
        Me.ToolStripMenuItemAppendsPayItems.Size = New Size(227, 22)
        Me.ToolStripMenuItemAppendsPayItems.Text = "&Append Checked Pay Item(s)"
        '
        'ToolStripMenuItemReplacePayItems
        '
        Me.ToolStripMenuItemReplacePayItems.Image = My.Resources.Resources.ReplacePayitems
        Me.ToolStripMenuItemReplacePayItems.Name = "ToolStripMenuItemReplacePayItems"
        Me.ToolStripMenuItemReplacePayItems.Size = New Size(227, 22)
        Me.ToolStripMenuItemReplacePayItems.Text = "&Replace Checked Pay Item(s)"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New Size(224, 6)
        '
        'ToolStripMenuItemMoveTop
        '
        Me.ToolStripMenuItemMoveTop.Name = "ToolStripMenuItemMoveTop"
        Me.ToolStripMenuItemMoveTop.Size = New Size(227, 22)
        Me.ToolStripMenuItemMoveTop.Text = "Move Pay Item to &Top"
        '
        'ToolStripMenuItemMoveUp
        '
        Me.ToolStripMenuItemMoveUp.Name = "ToolStripMenuItemMoveUp"
        Me.ToolStripMenuItemMoveUp.Size = New Size(227, 22)
        Me.ToolStripMenuItemMoveUp.Text = "Move Pay Item &Up"
        '
        'ToolStripMenuItemMoveDown
        '
        Me.ToolStripMenuItemMoveDown.Name = "ToolStripMenuItemMoveDown"
        Me.ToolStripMenuItemMoveDown.Size = New Size(227, 22)
        Me.ToolStripMenuItemMoveDown.Text = "Move Pay Item D&own"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New Size(224, 6)
        '
        'ToolStripMenuItemRemovePayitem
        '
        Me.ToolStripMenuItemRemovePayitem.Image = My.Resources.Resources.Delete
        Me.ToolStripMenuItemRemovePayitem.ImageScaling = ToolStripItemImageScaling.None
        Me.ToolStripMenuItemRemovePayitem.Name = "ToolStripMenuItemRemovePayitem"
        Me.ToolStripMenuItemRemovePayitem.ShowShortcutKeys = False
        Me.ToolStripMenuItemRemovePayitem.Size = New Size(227, 22)
        Me.ToolStripMenuItemRemovePayitem.Text = "R&emove Pay Item(s) "
        '
        'ClearListToolStripMenuItem
        '
        Me.ClearListToolStripMenuItem.Image = CType(resources.GetObject("ClearListToolStripMenuItem.Image"), Image)
        Me.ClearListToolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None
        Me.ClearListToolStripMenuItem.Name = "ClearListToolStripMenuItem"
        Me.ClearListToolStripMenuItem.Size = New Size(227, 22)
        Me.ClearListToolStripMenuItem.Text = "&Clear List"
        '
        'CheckBoxDrawWithCheckedPayItems
        '
        Me.CheckBoxDrawWithCheckedPayItems.AutoSize = True
        Me.CheckBoxDrawWithCheckedPayItems.BackColor = SystemColors.Control
        Me.CheckBoxDrawWithCheckedPayItems.Dock = DockStyle.Top
        Me.CheckBoxDrawWithCheckedPayItems.Enabled = False
        Me.CheckBoxDrawWithCheckedPayItems.Location = New Point(0, 0)
        Me.CheckBoxDrawWithCheckedPayItems.Name = "CheckBoxDrawWithCheckedPayItems"
        Me.CheckBoxDrawWithCheckedPayItems.Size = New Size(387, 17)
        Me.CheckBoxDrawWithCheckedPayItems.TabIndex = 3
        Me.CheckBoxDrawWithCheckedPayItems.Text = "Draw/Edit with Checked Pay Item(s)"
        Me.ToolTipsGeneral.SetToolTip(Me.CheckBoxDrawWithCheckedPayItems, "Appends checked pay item attributes when using drawing tools or edit tools")
        Me.CheckBoxDrawWithCheckedPayItems.UseVisualStyleBackColor = False
        '
        'TabPageAlignments
        '
        Me.TabPageAlignments.BackColor = SystemColors.Control
        Me.TabPageAlignments.Controls.Add(Me.TreeViewAlignments)
        Me.TabPageAlignments.Controls.Add(Me.Panel1)
        Me.TabPageAlignments.Location = New Point(4, 22)
        Me.TabPageAlignments.Name = "TabPageAlignments"
        Me.TabPageAlignments.Padding = New Padding(3)
        Me.TabPageAlignments.Size = New Size(387, 195)
        Me.TabPageAlignments.TabIndex = 3
        Me.TabPageAlignments.Text = "Alignments"
        '
        'TreeViewAlignments
        '
        Me.TreeViewAlignments.Dock = DockStyle.Fill
        Me.TreeViewAlignments.ImageIndex = 0
        Me.TreeViewAlignments.ImageList = Me.ImageListAlignments
        Me.TreeViewAlignments.Location = New Point(3, 90)
        Me.TreeViewAlignments.Name = "TreeViewAlignments"
        Me.TreeViewAlignments.SelectedImageIndex = 0
        Me.TreeViewAlignments.Size = New Size(381, 102)
        Me.TreeViewAlignments.TabIndex = 4
        '
        'ImageListAlignments
        '
        Me.ImageListAlignments.ImageStream = CType(resources.GetObject("ImageListAlignments.ImageStream"), ImageListStreamer)
        Me.ImageListAlignments.TransparentColor = Color.Transparent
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
        Me.Panel1.Dock = DockStyle.Top
        Me.Panel1.Location = New Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New Size(381, 87)
        Me.Panel1.TabIndex = 5
        '
        'LabelAlignmentSelection
        '
        Me.LabelAlignmentSelection.BorderStyle = BorderStyle.FixedSingle
        Me.LabelAlignmentSelection.Dock = DockStyle.Top
        Me.LabelAlignmentSelection.Location = New Point(0, 0)
        Me.LabelAlignmentSelection.Name = "LabelAlignmentSelection"
        Me.LabelAlignmentSelection.Size = New Size(381, 52)
        Me.LabelAlignmentSelection.TabIndex = 0
        Me.LabelAlignmentSelection.Text = "Select an alignment name to associate with the pay item data attached to each ent" &
    "ity. The alignment name will be written to XData on each Placement or Entity Edit" &
    " action."
        Me.LabelAlignmentSelection.TextAlign = ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New Point(6, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New Size(53, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Alignment"
        '
        'ButtonRefreshAlignments
        '
        Me.ButtonRefreshAlignments.Image = My.Resources.Resources.Refresh
        Me.ButtonRefreshAlignments.Location = New Point(273, 59)
        Me.ButtonRefreshAlignments.Name = "ButtonRefreshAlignments"
        Me.ButtonRefreshAlignments.Size = New Size(20, 20)
        Me.ButtonRefreshAlignments.TabIndex = 3
        Me.ToolTipsGeneral.SetToolTip(Me.ButtonRefreshAlignments, "Refresh the list of alignment names from the current drawing.")
        Me.ButtonRefreshAlignments.UseVisualStyleBackColor = True
        '
        'ComboBoxAlignmentSelection
        '
        Me.ComboBoxAlignmentSelection.DropDownStyle = ComboBoxStyle.DropDownList
        Me.ComboBoxAlignmentSelection.FormattingEnabled = True
        Me.ComboBoxAlignmentSelection.Location = New Point(65, 59)
        Me.ComboBoxAlignmentSelection.Name = "ComboBoxAlignmentSelection"
        Me.ComboBoxAlignmentSelection.Size = New Size(202, 21)
        Me.ComboBoxAlignmentSelection.TabIndex = 1
        '
        'ButtonSelectAlignment
        '
        Me.ButtonSelectAlignment.Image = My.Resources.Resources.PickObject
        Me.ButtonSelectAlignment.Location = New Point(299, 59)
        Me.ButtonSelectAlignment.Name = "ButtonSelectAlignment"
        Me.ButtonSelectAlignment.Size = New Size(20, 20)
        Me.ButtonSelectAlignment.TabIndex = 3
        Me.ToolTipsGeneral.SetToolTip(Me.ButtonSelectAlignment, "Graphically select alignment from the current drawing.")
        Me.ButtonSelectAlignment.UseVisualStyleBackColor = True
        '
        'TextBoxDatabasePath
        '
        Me.TextBoxDatabasePath.Dock = DockStyle.Top
        Me.TextBoxDatabasePath.Location = New Point(0, 0)
        Me.TextBoxDatabasePath.Name = "TextBoxDatabasePath"
        Me.TextBoxDatabasePath.ReadOnly = True
        Me.TextBoxDatabasePath.Size = New Size(395, 20)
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
        Me.ToolStripContainer2.ContentPanel.Size = New Size(395, 224)
        Me.ToolStripContainer2.Dock = DockStyle.Fill
        Me.ToolStripContainer2.Location = New Point(0, 0)
        Me.ToolStripContainer2.Name = "ToolStripContainer2"
        Me.ToolStripContainer2.Size = New Size(395, 249)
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
        Me.ListViewPayitems.Dock = DockStyle.Fill
        Me.ListViewPayitems.Font = New Font("Segoe UI", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Me.ListViewPayitems.FullRowSelect = True
        Me.ListViewPayitems.GridLines = True
        Me.ListViewPayitems.HideSelection = False
        Me.ListViewPayitems.Location = New Point(0, 0)
        Me.ListViewPayitems.Margin = New Padding(0)
        Me.ListViewPayitems.Name = "ListViewPayitems"
        Me.ListViewPayitems.Size = New Size(395, 224)
        Me.ListViewPayitems.SmallImageList = Me.ImageListEntity
        Me.ListViewPayitems.TabIndex = 4
        Me.ToolTipsGeneral.SetToolTip(Me.ListViewPayitems, "Select pay item as current, double click for default command, right click for opt" &
    "ions or drag to select pay items.")
        Me.ListViewPayitems.UseCompatibleStateImageBehavior = False
        Me.ListViewPayitems.View = View.Details
        Me.ListViewPayitems.Visible = False
        '
        'ListViewFilteredPayitems
        '
        Me.ListViewFilteredPayitems.AllowDrop = True
        Me.ListViewFilteredPayitems.BackColor = Color.White
        Me.ListViewFilteredPayitems.ContextMenuStrip = Me.ContextMenuStripListViewPayitem
        Me.ListViewFilteredPayitems.Dock = DockStyle.Fill
        Me.ListViewFilteredPayitems.FullRowSelect = True
        Me.ListViewFilteredPayitems.GridLines = True
        Me.ListViewFilteredPayitems.HideSelection = False
        Me.ListViewFilteredPayitems.Location = New Point(0, 0)
        Me.ListViewFilteredPayitems.Margin = New Padding(0)
        Me.ListViewFilteredPayitems.Name = "ListViewFilteredPayitems"
        Me.ListViewFilteredPayitems.Size = New Size(395, 224)
        Me.ListViewFilteredPayitems.SmallImageList = Me.ImageListEntity
        Me.ListViewFilteredPayitems.TabIndex = 3
        Me.ToolTipsGeneral.SetToolTip(Me.ListViewFilteredPayitems, "Select pay item as current, double click for default command, right click for opt" &
    "ions or drag to select pay items.")
        Me.ListViewFilteredPayitems.UseCompatibleStateImageBehavior = False
        Me.ListViewFilteredPayitems.View = View.Details
        Me.ListViewFilteredPayitems.Visible = False
        '
        'ToolStripSearch
        '
        Me.ToolStripSearch.Dock = DockStyle.None
        Me.ToolStripSearch.Items.AddRange(New ToolStripItem() {Me.ToolStripDropDownButtonFile, Me.ToolStripDropDownButtonView, Me.ToolStripSeparator8, Me.ToolStripButtonIdentifyPayitems, Me.ToolStripSeparatorID, Me.ToolStripButtonAppendsPayitems, Me.ToolStripButtonReplacePayitems, Me.ToolStripButtonFillRegion1, Me.ToolStripButtonRemovesPayitems, Me.ToolStripButtonEditPayItems, Me.ToolStripButtonMatchProp, Me.ToolStripSeparator17, Me.ToolStripSplitButtonLabelEntity, Me.ToolStripDropDownButtonHighlightOptions, Me.ToolStripSeparator19, Me.ToolStripDropDownButtonTools, Me.ToolStripDropDownButtonHelp, Me.ToolStripButtonShowProperties, Me.ToolStripButtonAddToSelected})
        Me.ToolStripSearch.Location = New Point(3, 0)
        Me.ToolStripSearch.Name = "ToolStripSearch"
        Me.ToolStripSearch.Size = New Size(392, 25)
        Me.ToolStripSearch.TabIndex = 2
        '
        'ToolStripDropDownButtonFile
        '
        Me.ToolStripDropDownButtonFile.DisplayStyle = ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButtonFile.DropDownItems.AddRange(New ToolStripItem() {Me.ToolStripMenuItemOpenPayitemDatabase, Me.ToolStripMenuItemSavePayitemDatabase, Me.ToolStripMenuItemSaveAsPayitemDatabase, Me.ToolStripSeparator22, Me.ToolStripMenuItemRecentFiles, Me.ToolStripMenuItemExportPayitems, Me.ToolStripSeparator23, Me.ToolStripMenuItemImportDefault})
        Me.ToolStripDropDownButtonFile.Image = My.Resources.Resources.OpenDatabase
        Me.ToolStripDropDownButtonFile.ImageTransparentColor = Color.Magenta
        Me.ToolStripDropDownButtonFile.Name = "ToolStripDropDownButtonFile"
        Me.ToolStripDropDownButtonFile.Size = New Size(38, 22)
        Me.ToolStripDropDownButtonFile.Text = "&File"
        '
        'ToolStripMenuItemOpenPayitemDatabase
        '
        Me.ToolStripMenuItemOpenPayitemDatabase.Image = My.Resources.Resources.OpenDatabase
        Me.ToolStripMenuItemOpenPayitemDatabase.Name = "ToolStripMenuItemOpenPayitemDatabase"
        Me.ToolStripMenuItemOpenPayitemDatabase.Size = New Size(136, 22)
        Me.ToolStripMenuItemOpenPayitemDatabase.Text = "&Open..."
        '
        'ToolStripMenuItemSavePayitemDatabase
        '
        Me.ToolStripMenuItemSavePayitemDatabase.Image = My.Resources.Resources.Save
        Me.ToolStripMenuItemSavePayitemDatabase.Name = "ToolStripMenuItemSavePayitemDatabase"
        Me.ToolStripMenuItemSavePayitemDatabase.Size = New Size(136, 22)
        Me.ToolStripMenuItemSavePayitemDatabase.Text = "&Save"
        '
        'ToolStripMenuItemSaveAsPayitemDatabase
        '
        Me.ToolStripMenuItemSaveAsPayitemDatabase.Image = My.Resources.Resources.Save
        Me.ToolStripMenuItemSaveAsPayitemDatabase.Name = "ToolStripMenuItemSaveAsPayitemDatabase"
        Me.ToolStripMenuItemSaveAsPayitemDatabase.Size = New Size(136, 22)
        Me.ToolStripMenuItemSaveAsPayitemDatabase.Text = "Save &As..."
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        Me.ToolStripSeparator22.Size = New Size(133, 6)
        '
        'ToolStripMenuItemRecentFiles
        '
        Me.ToolStripMenuItemRecentFiles.Name = "ToolStripMenuItemRecentFiles"
        Me.ToolStripMenuItemRecentFiles.Size = New Size(136, 22)
        Me.ToolStripMenuItemRecentFiles.Text = "&Recent Files"
        '
        'ToolStripMenuItemExportPayitems
        '
        Me.ToolStripMenuItemExportPayitems.Name = "ToolStripMenuItemExportPayitems"
        Me.ToolStripMenuItemExportPayitems.Size = New Size(136, 22)
        Me.ToolStripMenuItemExportPayitems.Text = "&Export..."
        Me.ToolStripMenuItemExportPayitems.ToolTipText = "Export pay item data in AECMerge format."
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        Me.ToolStripSeparator23.Size = New Size(133, 6)
        '
        'ToolStripMenuItemImportDefault
        '
        Me.ToolStripMenuItemImportDefault.Image = My.Resources.Resources.text
        Me.ToolStripMenuItemImportDefault.Name = "ToolStripMenuItemImportDefault"
        Me.ToolStripMenuItemImportDefault.Size = New Size(136, 22)
        Me.ToolStripMenuItemImportDefault.Text = "&Default..."
        Me.ToolStripMenuItemImportDefault.ToolTipText = "Open and process default pay items database."
        '
        'ToolStripDropDownButtonView
        '
        Me.ToolStripDropDownButtonView.DisplayStyle = ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButtonView.DropDownItems.AddRange(New ToolStripItem() {Me.ShowCategoriesToolStripMenuItem, Me.HideCategoriesToolStripMenuItem, Me.ToolStripSeparator3, Me.HorizontalViewToolStripMenuItem, Me.ShowDraftingItemsToolStripMenuItem})
        Me.ToolStripDropDownButtonView.ImageTransparentColor = Color.Magenta
        Me.ToolStripDropDownButtonView.Name = "ToolStripDropDownButtonView"
        Me.ToolStripDropDownButtonView.Size = New Size(45, 22)
        Me.ToolStripDropDownButtonView.Text = "&View"
        Me.ToolStripDropDownButtonView.ToolTipText = "Setup pay item and category views."
        '
        'ShowCategoriesToolStripMenuItem
        '
        Me.ShowCategoriesToolStripMenuItem.Checked = True
        Me.ShowCategoriesToolStripMenuItem.CheckOnClick = True
        Me.ShowCategoriesToolStripMenuItem.CheckState = CheckState.Checked
        Me.ShowCategoriesToolStripMenuItem.Image = My.Resources.Resources.Categories
        Me.ShowCategoriesToolStripMenuItem.Name = "ShowCategoriesToolStripMenuItem"
        Me.ShowCategoriesToolStripMenuItem.Size = New Size(162, 22)
        Me.ShowCategoriesToolStripMenuItem.Text = "&Show Categories"
        '
        'HideCategoriesToolStripMenuItem
        '
        Me.HideCategoriesToolStripMenuItem.CheckOnClick = True
        Me.HideCategoriesToolStripMenuItem.Image = My.Resources.Resources.CategoriesOff
        Me.HideCategoriesToolStripMenuItem.Name = "HideCategoriesToolStripMenuItem"
        Me.HideCategoriesToolStripMenuItem.Size = New Size(162, 22)
        Me.HideCategoriesToolStripMenuItem.Text = "&Hide Categories"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New Size(159, 6)
        '
        'HorizontalViewToolStripMenuItem
        '
        Me.HorizontalViewToolStripMenuItem.CheckOnClick = True
        Me.HorizontalViewToolStripMenuItem.Image = My.Resources.Resources.Horizontal
        Me.HorizontalViewToolStripMenuItem.Name = "HorizontalViewToolStripMenuItem"
        Me.HorizontalViewToolStripMenuItem.Size = New Size(162, 22)
        Me.HorizontalViewToolStripMenuItem.Text = "Horizontal &View"
        '
        'ShowDraftingItemsToolStripMenuItem
        '
        Me.ShowDraftingItemsToolStripMenuItem.Name = "ShowDraftingItemsToolStripMenuItem"
        Me.ShowDraftingItemsToolStripMenuItem.Size = New Size(162, 22)
        Me.ShowDraftingItemsToolStripMenuItem.Text = "Drafting Items"
        Me.ShowDraftingItemsToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New Size(6, 25)
        '
        'ToolStripButtonIdentifyPayitems
        '
        Me.ToolStripButtonIdentifyPayitems.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonIdentifyPayitems.Image = My.Resources.Resources.id
        Me.ToolStripButtonIdentifyPayitems.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonIdentifyPayitems.Name = "ToolStripButtonIdentifyPayitems"
        Me.ToolStripButtonIdentifyPayitems.Size = New Size(23, 22)
        Me.ToolStripButtonIdentifyPayitems.ToolTipText = "Select to identify or identify selected entity."
        '
        'ToolStripSeparatorID
        '
        Me.ToolStripSeparatorID.Name = "ToolStripSeparatorID"
        Me.ToolStripSeparatorID.Size = New Size(6, 25)
        '
        'ToolStripButtonAppendsPayitems
        '
        Me.ToolStripButtonAppendsPayitems.AutoToolTip = False
        Me.ToolStripButtonAppendsPayitems.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonAppendsPayitems.Image = My.Resources.Resources.AssignPayitems
        Me.ToolStripButtonAppendsPayitems.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonAppendsPayitems.Name = "ToolStripButtonAppendsPayitems"
        Me.ToolStripButtonAppendsPayitems.Size = New Size(23, 22)
        Me.ToolStripButtonAppendsPayitems.Text = "Append pay items"
        Me.ToolStripButtonAppendsPayitems.ToolTipText = "Append the selected pay item(s) or design data to object(s)."
        '
        'ToolStripButtonReplacePayitems
        '
        Me.ToolStripButtonReplacePayitems.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonReplacePayitems.Image = My.Resources.Resources.ReplacePayitems
        Me.ToolStripButtonReplacePayitems.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonReplacePayitems.Name = "ToolStripButtonReplacePayitems"
        Me.ToolStripButtonReplacePayitems.Size = New Size(23, 22)
        Me.ToolStripButtonReplacePayitems.Text = "Replace pay items"
        Me.ToolStripButtonReplacePayitems.ToolTipText = "Replaces pay item(s) or design data for the selected object(s)."
        '
        'ToolStripButtonFillRegion1
        '
        Me.ToolStripButtonFillRegion1.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonFillRegion1.Image = My.Resources.Resources.AssignArea
        Me.ToolStripButtonFillRegion1.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonFillRegion1.Name = "ToolStripButtonFillRegion1"
        Me.ToolStripButtonFillRegion1.Size = New Size(23, 22)
        Me.ToolStripButtonFillRegion1.Text = "&Fill Region"
        Me.ToolStripButtonFillRegion1.ToolTipText = "Fill closed region with hatch and attach selected pay item(s) or design data."
        '
        'ToolStripButtonRemovesPayitems
        '
        Me.ToolStripButtonRemovesPayitems.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonRemovesPayitems.Image = My.Resources.Resources.RemovePayitems
        Me.ToolStripButtonRemovesPayitems.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonRemovesPayitems.Name = "ToolStripButtonRemovesPayitems"
        Me.ToolStripButtonRemovesPayitems.Size = New Size(23, 22)
        Me.ToolStripButtonRemovesPayitems.Text = "Remove Pay Item Data"
        Me.ToolStripButtonRemovesPayitems.ToolTipText = "Remove all pay item and design data for selected object(s)."
        '
        'ToolStripButtonEditPayItems
        '
        Me.ToolStripButtonEditPayItems.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonEditPayItems.Image = My.Resources.Resources.EditPayitems
        Me.ToolStripButtonEditPayItems.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonEditPayItems.Name = "ToolStripButtonEditPayItems"
        Me.ToolStripButtonEditPayItems.Size = New Size(23, 22)
        Me.ToolStripButtonEditPayItems.Text = "Edit pay items"
        Me.ToolStripButtonEditPayItems.ToolTipText = "Edit pay item(s) or design data on selected object."
        '
        'ToolStripButtonMatchProp
        '
        Me.ToolStripButtonMatchProp.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonMatchProp.Image = My.Resources.Resources.MatchProp
        Me.ToolStripButtonMatchProp.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonMatchProp.Name = "ToolStripButtonMatchProp"
        Me.ToolStripButtonMatchProp.Size = New Size(23, 22)
        Me.ToolStripButtonMatchProp.Text = "Match Properties"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New Size(6, 25)
        '
        'ToolStripSplitButtonLabelEntity
        '
        Me.ToolStripSplitButtonLabelEntity.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripSplitButtonLabelEntity.DropDownItems.AddRange(New ToolStripItem() {Me.ToolStripMenuItemIdentifyAreaFromLabel, Me.ToolStripMenuItemIDAreaDelete, Me.FindAreaByIDToolStripMenuItem})
        Me.ToolStripSplitButtonLabelEntity.Image = My.Resources.Resources.Label
        Me.ToolStripSplitButtonLabelEntity.ImageTransparentColor = Color.Magenta
        Me.ToolStripSplitButtonLabelEntity.Name = "ToolStripSplitButtonLabelEntity"
        Me.ToolStripSplitButtonLabelEntity.Size = New Size(32, 22)
        Me.ToolStripSplitButtonLabelEntity.Text = "Hatch Area Labels"
        '
        'ToolStripMenuItemIdentifyAreaFromLabel
        '
        Me.ToolStripMenuItemIdentifyAreaFromLabel.Image = My.Resources.Resources.LabelID
        Me.ToolStripMenuItemIdentifyAreaFromLabel.Name = "ToolStripMenuItemIdentifyAreaFromLabel"
        Me.ToolStripMenuItemIdentifyAreaFromLabel.Size = New Size(202, 22)
        Me.ToolStripMenuItemIdentifyAreaFromLabel.Text = "&ID Area"
        '
        'ToolStripMenuItemIDAreaDelete
        '
        Me.ToolStripMenuItemIDAreaDelete.Image = My.Resources.Resources.LabelDelete
        Me.ToolStripMenuItemIDAreaDelete.Name = "ToolStripMenuItemIDAreaDelete"
        Me.ToolStripMenuItemIDAreaDelete.Size = New Size(202, 22)
        Me.ToolStripMenuItemIDAreaDelete.Text = "&Delete Hatch Area/Label"
        Me.ToolStripMenuItemIDAreaDelete.ToolTipText = "Select hatch area(s) or area label(s) to delete as pair(s)."
        '
        'FindAreaByIDToolStripMenuItem
        '
        Me.FindAreaByIDToolStripMenuItem.Name = "FindAreaByIDToolStripMenuItem"
        Me.FindAreaByIDToolStripMenuItem.Size = New Size(202, 22)
        Me.FindAreaByIDToolStripMenuItem.Text = "&Find Area by ID"
        '
        'ToolStripDropDownButtonHighlightOptions
        '
        Me.ToolStripDropDownButtonHighlightOptions.AutoToolTip = False
        Me.ToolStripDropDownButtonHighlightOptions.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButtonHighlightOptions.DropDownItems.AddRange(New ToolStripItem() {Me.ToolStripMenuItemHighlightObjectsWithPayItems, Me.ToolStripMenuItemHighlightObjectsWithoutPayItems, Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems, Me.ToolStripMenuItemToggleHighlightorShow, Me.ToolStripMenuItemClearHighlight, Me.ToolStripSeparator10, Me.ToolStripMenuItemSelectEntities})
        Me.ToolStripDropDownButtonHighlightOptions.Image = My.Resources.Resources.ClearHighlighted1
        Me.ToolStripDropDownButtonHighlightOptions.ImageTransparentColor = Color.Magenta
        Me.ToolStripDropDownButtonHighlightOptions.Name = "ToolStripDropDownButtonHighlightOptions"
        Me.ToolStripDropDownButtonHighlightOptions.Size = New Size(29, 22)
        '
        'ToolStripMenuItemHighlightObjectsWithPayItems
        '
        Me.ToolStripMenuItemHighlightObjectsWithPayItems.Image = My.Resources.Resources.HighlightWith
        Me.ToolStripMenuItemHighlightObjectsWithPayItems.Name = "ToolStripMenuItemHighlightObjectsWithPayItems"
        Me.ToolStripMenuItemHighlightObjectsWithPayItems.Size = New Size(291, 22)
        Me.ToolStripMenuItemHighlightObjectsWithPayItems.Text = "Highlight objects with pay items"
        '
        'ToolStripMenuItemHighlightObjectsWithoutPayItems
        '
        Me.ToolStripMenuItemHighlightObjectsWithoutPayItems.Image = My.Resources.Resources.HighlightWithout
        Me.ToolStripMenuItemHighlightObjectsWithoutPayItems.Name = "ToolStripMenuItemHighlightObjectsWithoutPayItems"
        Me.ToolStripMenuItemHighlightObjectsWithoutPayItems.Size = New Size(291, 22)
        Me.ToolStripMenuItemHighlightObjectsWithoutPayItems.Text = "Highlight objects without pay items"
        '
        'ToolStripMenuItemHighlightObjectsWithSelectedPayItems
        '
        Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Image = My.Resources.Resources.HighlightWithSelected
        Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Name = "ToolStripMenuItemHighlightObjectsWithSelectedPayItems"
        Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Size = New Size(291, 22)
        Me.ToolStripMenuItemHighlightObjectsWithSelectedPayItems.Text = "Highlight objects with selected pay items"
        '
        'ToolStripMenuItemToggleHighlightorShow
        '
        Me.ToolStripMenuItemToggleHighlightorShow.Checked = True
        Me.ToolStripMenuItemToggleHighlightorShow.CheckState = CheckState.Checked
        Me.ToolStripMenuItemToggleHighlightorShow.Name = "ToolStripMenuItemToggleHighlightorShow"
        Me.ToolStripMenuItemToggleHighlightorShow.Size = New Size(291, 22)
        Me.ToolStripMenuItemToggleHighlightorShow.Text = "Toggle Highlight/Show"
        '
        'ToolStripMenuItemClearHighlight
        '
        Me.ToolStripMenuItemClearHighlight.Checked = True
        Me.ToolStripMenuItemClearHighlight.CheckState = CheckState.Checked
        Me.ToolStripMenuItemClearHighlight.Image = My.Resources.Resources.ClearHighlighted
        Me.ToolStripMenuItemClearHighlight.Name = "ToolStripMenuItemClearHighlight"
        Me.ToolStripMenuItemClearHighlight.Size = New Size(291, 22)
        Me.ToolStripMenuItemClearHighlight.Text = "&Clear Highlight"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New Size(288, 6)
        '
        'ToolStripMenuItemSelectEntities
        '
        Me.ToolStripMenuItemSelectEntities.Name = "ToolStripMenuItemSelectEntities"
        Me.ToolStripMenuItemSelectEntities.Size = New Size(291, 22)
        Me.ToolStripMenuItemSelectEntities.Text = "Select Entities "
        Me.ToolStripMenuItemSelectEntities.ToolTipText = "Select entities found during Highlight/Show."
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New Size(6, 25)
        '
        'ToolStripDropDownButtonTools
        '
        Me.ToolStripDropDownButtonTools.AutoToolTip = False
        Me.ToolStripDropDownButtonTools.DisplayStyle = ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButtonTools.DropDownItems.AddRange(New ToolStripItem() {Me.ToolStripMenuItemShowLayerWarning, Me.ToolStripMenuItemShowDrawingTools, Me.ToolStripMenuItemShowToolstripsTooltips, Me.ToolStripMenuItemShowObjectProperties, Me.ToolStripSeparator4, Me.ToolStripMenuItemTestBlocks, Me.ToolStripMenuItemTestLayers, Me.PayItemExceptionsToolStripMenuItem, Me.ToolStripSeparator14, Me.ToolStripMenuItemVerifyEnvironment, Me.ToolStripSeparator21, Me.ToolStripMenuItemOptions, Me.ToolStripMenuItemDebug})
        Me.ToolStripDropDownButtonTools.ImageTransparentColor = Color.Magenta
        Me.ToolStripDropDownButtonTools.Name = "ToolStripDropDownButtonTools"
        Me.ToolStripDropDownButtonTools.Size = New Size(49, 22)
        Me.ToolStripDropDownButtonTools.Text = "&Tools"
        '
        'ToolStripMenuItemShowLayerWarning
        '
        Me.ToolStripMenuItemShowLayerWarning.CheckOnClick = True
        Me.ToolStripMenuItemShowLayerWarning.Image = My.Resources.Resources.Yield
        Me.ToolStripMenuItemShowLayerWarning.Name = "ToolStripMenuItemShowLayerWarning"
        Me.ToolStripMenuItemShowLayerWarning.Size = New Size(204, 22)
        Me.ToolStripMenuItemShowLayerWarning.Text = "Show Layer &Warning"
        '
        'ToolStripMenuItemShowDrawingTools
        '
        Me.ToolStripMenuItemShowDrawingTools.CheckOnClick = True
        Me.ToolStripMenuItemShowDrawingTools.Image = My.Resources.Resources.InsertBlock
        Me.ToolStripMenuItemShowDrawingTools.Name = "ToolStripMenuItemShowDrawingTools"
        Me.ToolStripMenuItemShowDrawingTools.Size = New Size(204, 22)
        Me.ToolStripMenuItemShowDrawingTools.Text = "Show &Drawing Tools"
        '
        'ToolStripMenuItemShowToolstripsTooltips
        '
        Me.ToolStripMenuItemShowToolstripsTooltips.CheckOnClick = True
        Me.ToolStripMenuItemShowToolstripsTooltips.Image = My.Resources.Resources.information3
        Me.ToolStripMenuItemShowToolstripsTooltips.Name = "ToolStripMenuItemShowToolstripsTooltips"
        Me.ToolStripMenuItemShowToolstripsTooltips.Size = New Size(204, 22)
        Me.ToolStripMenuItemShowToolstripsTooltips.Text = "Show &Tool Tips"
        '
        'ToolStripMenuItemShowObjectProperties
        '
        Me.ToolStripMenuItemShowObjectProperties.CheckOnClick = True
        Me.ToolStripMenuItemShowObjectProperties.Image = My.Resources.Resources.Properties
        Me.ToolStripMenuItemShowObjectProperties.Name = "ToolStripMenuItemShowObjectProperties"
        Me.ToolStripMenuItemShowObjectProperties.Size = New Size(204, 22)
        Me.ToolStripMenuItemShowObjectProperties.Text = "Show &XData Pop-up Info"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New Size(201, 6)
        '
        'ToolStripMenuItemTestBlocks
        '
        Me.ToolStripMenuItemTestBlocks.Name = "ToolStripMenuItemTestBlocks"
        Me.ToolStripMenuItemTestBlocks.Size = New Size(204, 22)
        Me.ToolStripMenuItemTestBlocks.Text = "Verify &Blocks"
        '
        'ToolStripMenuItemTestLayers
        '
        Me.ToolStripMenuItemTestLayers.Name = "ToolStripMenuItemTestLayers"
        Me.ToolStripMenuItemTestLayers.Size = New Size(204, 22)
        Me.ToolStripMenuItemTestLayers.Text = "Verify &Layers"
        '
        'PayItemExceptionsToolStripMenuItem
        '
        Me.PayItemExceptionsToolStripMenuItem.Name = "PayItemExceptionsToolStripMenuItem"
        Me.PayItemExceptionsToolStripMenuItem.Size = New Size(204, 22)
        Me.PayItemExceptionsToolStripMenuItem.Text = "Verify &Pay Items..."
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New Size(201, 6)
        '
        'ToolStripMenuItemVerifyEnvironment
        '
        Me.ToolStripMenuItemVerifyEnvironment.Image = My.Resources.Resources.Magnify
        Me.ToolStripMenuItemVerifyEnvironment.Name = "ToolStripMenuItemVerifyEnvironment"
        Me.ToolStripMenuItemVerifyEnvironment.Size = New Size(204, 22)
        Me.ToolStripMenuItemVerifyEnvironment.Text = "Verify &Environment..."
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        Me.ToolStripSeparator21.Size = New Size(201, 6)
        '
        'ToolStripMenuItemOptions
        '
        Me.ToolStripMenuItemOptions.Name = "ToolStripMenuItemOptions"
        Me.ToolStripMenuItemOptions.Size = New Size(204, 22)
        Me.ToolStripMenuItemOptions.Text = "&Options..."
        '
        'ToolStripMenuItemDebug
        '
        Me.ToolStripMenuItemDebug.Name = "ToolStripMenuItemDebug"
        Me.ToolStripMenuItemDebug.Size = New Size(204, 22)
        Me.ToolStripMenuItemDebug.Text = "Deb&ug..."
        Me.ToolStripMenuItemDebug.Visible = False
        '
        'ToolStripDropDownButtonHelp
        '
        Me.ToolStripDropDownButtonHelp.BackgroundImageLayout = ImageLayout.Center
        Me.ToolStripDropDownButtonHelp.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButtonHelp.DropDownItems.AddRange(New ToolStripItem() {Me.ReadmeToolStripMenuItem, Me.LogFileToolStripMenuItem, Me.ReferenceGuideToolStripMenuItem, Me.ToolStripSeparator15, Me.AboutToolStripMenuItem})
        Me.ToolStripDropDownButtonHelp.Image = CType(resources.GetObject("ToolStripDropDownButtonHelp.Image"), Image)
        Me.ToolStripDropDownButtonHelp.ImageTransparentColor = Color.FromArgb(CType(CType(1, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ToolStripDropDownButtonHelp.Name = "ToolStripDropDownButtonHelp"
        Me.ToolStripDropDownButtonHelp.Size = New Size(29, 22)
        Me.ToolStripDropDownButtonHelp.Text = "Help"
        '
        'ReadmeToolStripMenuItem
        '
        Me.ReadmeToolStripMenuItem.Name = "ReadmeToolStripMenuItem"
        Me.ReadmeToolStripMenuItem.Size = New Size(160, 22)
        Me.ReadmeToolStripMenuItem.Text = "&Readme"
        '
        'LogFileToolStripMenuItem
        '
        Me.LogFileToolStripMenuItem.Name = "LogFileToolStripMenuItem"
        Me.LogFileToolStripMenuItem.Size = New Size(160, 22)
        Me.LogFileToolStripMenuItem.Text = "&Log File"
        '
        'ReferenceGuideToolStripMenuItem
        '
        Me.ReferenceGuideToolStripMenuItem.Name = "ReferenceGuideToolStripMenuItem"
        Me.ReferenceGuideToolStripMenuItem.Size = New Size(160, 22)
        Me.ReferenceGuideToolStripMenuItem.Text = "Reference &Guide"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New Size(157, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New Size(160, 22)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'ToolStripButtonShowProperties
        '
        Me.ToolStripButtonShowProperties.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonShowProperties.Image = My.Resources.Resources.text
        Me.ToolStripButtonShowProperties.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonShowProperties.Name = "ToolStripButtonShowProperties"
        Me.ToolStripButtonShowProperties.Size = New Size(23, 22)
        Me.ToolStripButtonShowProperties.Text = "Show/Hide Properties palette"
        Me.ToolStripButtonShowProperties.Visible = False
        '
        'ToolStripButtonAddToSelected
        '
        Me.ToolStripButtonAddToSelected.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonAddToSelected.Image = My.Resources.Resources.Plus
        Me.ToolStripButtonAddToSelected.ImageScaling = ToolStripItemImageScaling.None
        Me.ToolStripButtonAddToSelected.ImageTransparentColor = Color.Magenta
        Me.ToolStripButtonAddToSelected.Name = "ToolStripButtonAddToSelected"
        Me.ToolStripButtonAddToSelected.Size = New Size(23, 22)
        Me.ToolStripButtonAddToSelected.Text = "Add To Selected Pay Items"
        Me.ToolStripButtonAddToSelected.ToolTipText = "Adds pay item(s) to Selected Pay Items list"
        Me.ToolStripButtonAddToSelected.Visible = False
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New Size(196, 22)
        Me.ToolStripMenuItem5.Text = "&Add to Favorites"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.DropDownItems.AddRange(New ToolStripItem() {Me.ToolStripMenuItem7, Me.ToolStripSeparator6})
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New Size(196, 22)
        Me.ToolStripMenuItem6.Text = "&Remove from Favorites"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New Size(192, 22)
        Me.ToolStripMenuItem7.Text = "Select Item to Remove"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New Size(189, 6)
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New Size(193, 6)
        '
        'ContextMenuStripHelp
        '
        Me.ContextMenuStripHelp.Name = "ContextMenuStripHelp"
        Me.ContextMenuStripHelp.Size = New Size(61, 4)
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
        Me.ToolStripSeparator16.Size = New Size(6, 6)
        '
        'PanelAttributesOn
        '
        Me.PanelAttributesOn.Controls.Add(Me.ToolStripContainer1)
        Me.PanelAttributesOn.Dock = DockStyle.Fill
        Me.PanelAttributesOn.Location = New Point(0, 0)
        Me.PanelAttributesOn.Margin = New Padding(0)
        Me.PanelAttributesOn.Name = "PanelAttributesOn"
        Me.PanelAttributesOn.Size = New Size(400, 550)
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
        Me.ToolStripButton1.Size = New Size(23, 23)
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New Size(23, 23)
        '
        'UCEntityManager
        '
        Me.AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.Controls.Add(Me.PanelAttributesOn)
        Me.Margin = New Padding(0)
        Me.Name = "UCEntityManager"
        Me.Size = New Size(400, 550)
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
        CType(Me.SplitContainerMainPayitemCategoriesAndListView, ComponentModel.ISupportInitialize).EndInit()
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

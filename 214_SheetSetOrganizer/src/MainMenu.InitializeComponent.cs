using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace SheetSetOrganizer
{
    /// <summary>
    /// The window's controls (the designer half, absent), written from the fields MainMenu.cs declares and the handlers
    /// the other MainMenu files hold, laid out as the newer organizer's (215) window: the File, Plot, Create, View,
    /// Revisions, Tools, Settings and Help menus, the tool bar, the sheet sets list, the sheet components tree, the
    /// sheet grid with its context menu, the selection buttons, Save Changes and Exit, and the status bar.
    /// </summary>
    public partial class MainMenu
    {
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
            menuStrip1 = new MenuStrip();
            fileToolStripMenuItem = new ToolStripMenuItem();
            openToolStripMenuItem = new ToolStripMenuItem();
            projectToolStripMenuItem = new ToolStripMenuItem();
            recentProjectsToolStripMenuItem = new ToolStripMenuItem();
            saveChangesToolStripMenuItem = new ToolStripMenuItem();
            closeToolStripMenuItem = new ToolStripMenuItem();
            exitToolStripMenuItem = new ToolStripMenuItem();
            plotToolStripMenuItem = new ToolStripMenuItem();
            allSheetsToolStripMenuItem = new ToolStripMenuItem();
            plotMissingFilesToolStripMenuItem = new ToolStripMenuItem();
            allOutofDateSheetsToolStripMenuItem = new ToolStripMenuItem();
            sheetsBySheetSetToolStripMenuItem = new ToolStripMenuItem();
            createToolStripMenuItem = new ToolStripMenuItem();
            createSheetIndexHTMLToolStripMenuItem = new ToolStripMenuItem();
            createProjectIndexXMLToolStripMenuItem = new ToolStripMenuItem();
            createProjectPDFToolStripMenuItem = new ToolStripMenuItem();
            createRevisionSheetNDXhtmToolStripMenuItem = new ToolStripMenuItem();
            createRevisionProjectpdfToolStripMenuItem = new ToolStripMenuItem();
            createRevisionpdfToolStripMenuItem = new ToolStripMenuItem();
            viewToolStripMenuItem = new ToolStripMenuItem();
            viewSheetIndexHTMLToolStripMenuItem = new ToolStripMenuItem();
            viewProjectPDFDocumentToolStripMenuItem = new ToolStripMenuItem();
            viewRevisionSheetNDXReportToolStripMenuItem = new ToolStripMenuItem();
            viewRevisionProjectpdfDocumentToolStripMenuItem = new ToolStripMenuItem();
            viewRevisionPDFToolStripMenuItem = new ToolStripMenuItem();
            errorLogToolStripMenuItem = new ToolStripMenuItem();
            revisionsToolStripMenuItem = new ToolStripMenuItem();
            createNewRevisionToolStripMenuItem = new ToolStripMenuItem();
            addToCurrentRevisionToolStripMenuItem = new ToolStripMenuItem();
            toolsToolStripMenuItem = new ToolStripMenuItem();
            refreshToolStripMenuItem = new ToolStripMenuItem();
            foreignSheetsToolStripMenuItem = new ToolStripMenuItem();
            importForeignSheetsToolStripMenuItem = new ToolStripMenuItem();
            editForeignSheetsToolStripMenuItem = new ToolStripMenuItem();
            reportsToolStripMenuItem1 = new ToolStripMenuItem();
            allSheetsReportToolStripMenuItem = new ToolStripMenuItem();
            missingPlotFileReportToolStripMenuItem = new ToolStripMenuItem();
            outOfDatePlotFileReportToolStripMenuItem = new ToolStripMenuItem();
            validationToolStripMenuItem = new ToolStripMenuItem();
            validatePlotFilesToolStripMenuItemold = new ToolStripMenuItem();
            validateProjectFilesToolStripMenuItem = new ToolStripMenuItem();
            validateSheetChangesToolStripMenuItem = new ToolStripMenuItem();
            settingsToolStripMenuItem = new ToolStripMenuItem();
            userSettingsToolStripMenuItem = new ToolStripMenuItem();
            menuViewToolbars = new ToolStripMenuItem();
            helpToolStripMenuItem = new ToolStripMenuItem();
            legendToolStripMenuItem = new ToolStripMenuItem();
            aboutToolStripMenuItem = new ToolStripMenuItem();
            contextMenuStrip1 = new ContextMenuStrip(components);
            editToolStripMenuItem = new ToolStripMenuItem();
            editSelectedSheetsToolStripMenuItem = new ToolStripMenuItem();
            editSelectedCellsToolStripMenuItem = new ToolStripMenuItem();
            addForeignSheetToolStripMenuItem = new ToolStripMenuItem();
            markAsObsoleteToolStripMenuItem = new ToolStripMenuItem();
            reOrderSheetsToolStripMenuItem = new ToolStripMenuItem();
            moveUpToolStripMenuItem = new ToolStripMenuItem();
            moveDownToolStripMenuItem = new ToolStripMenuItem();
            cutSheetsToolStripMenuItem = new ToolStripMenuItem();
            insertCutSheetsToolStripMenuItem = new ToolStripMenuItem();
            reNumberSheetsToolStripMenuItem = new ToolStripMenuItem();
            plotSelectedSheetsToolStripMenuItem = new ToolStripMenuItem();
            toolStripSeparator1 = new ToolStripSeparator();
            toolStripSeparator2 = new ToolStripSeparator();
            toolStripSeparator3 = new ToolStripSeparator();
            toolStripSeparator4 = new ToolStripSeparator();
            toolStripSeparator5 = new ToolStripSeparator();
            toolStripSeparator6 = new ToolStripSeparator();
            toolStripSeparator7 = new ToolStripSeparator();
            toolStripSeparator8 = new ToolStripSeparator();
            toolStripSeparator9 = new ToolStripSeparator();
            toolStripSeparator10 = new ToolStripSeparator();
            toolStripSeparator11 = new ToolStripSeparator();
            toolStripSeparator12 = new ToolStripSeparator();
            toolStripSeparator13 = new ToolStripSeparator();
            toolStripSeparator14 = new ToolStripSeparator();
            toolStripSeparator15 = new ToolStripSeparator();
            toolStripSeparator16 = new ToolStripSeparator();
            toolStripSeparator17 = new ToolStripSeparator();
            toolStripSeparator18 = new ToolStripSeparator();
            toolStripSeparator19 = new ToolStripSeparator();
            toolStripSeparator20 = new ToolStripSeparator();
            toolStripSeparator21 = new ToolStripSeparator();
            toolStripSeparator22 = new ToolStripSeparator();
            toolStripSeparator23 = new ToolStripSeparator();
            toolStripSeparator24 = new ToolStripSeparator();
            toolStripSeparator25 = new ToolStripSeparator();
            toolStripSeparator26 = new ToolStripSeparator();
            toolStripSeparator27 = new ToolStripSeparator();
            toolStripSeparator28 = new ToolStripSeparator();
            toolStripSeparator29 = new ToolStripSeparator();
            folderBrowserDialog1 = new FolderBrowserDialog();
            openFileDialog1 = new OpenFileDialog();
            openForeignFilesDialog = new OpenFileDialog();
            tabControlLayout = new TabControl();
            tabSheetOrganizer = new TabPage();
            treeViewNodeToolTip = new ToolTip(components);
            imageListComponents = new ImageList(components);
            toolBarImageList = new ImageList(components);
            toolBar = new ToolBar();
            OpenToolBarButton = new ToolBarButton();
            SaveToolBarButton = new ToolBarButton();
            PlotToolBarButton = new ToolBarButton();
            SheetNDXhtmToolBarButton = new ToolBarButton();
            ProjectIndexXmlToolBarButton = new ToolBarButton();
            ProjectPDFToolBarButton = new ToolBarButton();
            ForeignSheetsToolBarButton = new ToolBarButton();
            UnPlottedSheetsReportToolBarButton = new ToolBarButton();
            splitContainer1 = new SplitContainer();
            splitContainer2 = new SplitContainer();
            groupBoxSheetSets = new GroupBox();
            listViewDSTFiles = new ListView();
            FileName = new ColumnHeader();
            FilePath = new ColumnHeader();
            Description = new ColumnHeader();
            btnSelectAllSheetSets = new Button();
            btnDeselectAllSheetSets = new Button();
            btnInvertSheetSetSelection = new Button();
            groupBoxSubsets = new GroupBox();
            treeViewComponents = new TreeView();
            groupBoxSheets = new GroupBox();
            dataGridViewSheets = new DataGridView();
            subSetDataListBindingSource = new BindingSource(components);
            eCSOSubSetDataBindingSource = new BindingSource(components);
            lblSheetDisplayedTotal = new Label();
            lblSheetsSelectedTotal = new Label();
            lblCurrentRevision = new Label();
            txtNewCellValue = new TextBox();
            chboxShowObsolete = new CheckBox();
            btnSelectAllSheets = new Button();
            btnDeselectAllSheets = new Button();
            btnInvertSheetSelection = new Button();
            btnSaveChanges = new Button();
            btnExit = new Button();
            projectStatusStrip = new StatusStrip();
            projectToolStripStatusLabel = new ToolStripStatusLabel();
            toolStripStatusLabel1 = new ToolStripStatusLabel();

            SuspendLayout();

            // Images of the components tree: 0 a component without checked sheet sets, 1 the project or a
            // component with sheets in the checked sets; the tool bar's (blank placeholders).
            imageListComponents.ImageSize = new Size(16, 16);
            imageListComponents.Images.Add(new Bitmap(16, 16));
            imageListComponents.Images.Add(new Bitmap(16, 16));
            toolBarImageList.ImageSize = new Size(16, 16);
            for (int i = 0; i < 8; i++)
                toolBarImageList.Images.Add(new Bitmap(16, 16));

            // The menus
            menuStrip1.Name = "menuStrip1";
            menuStrip1.Dock = DockStyle.Top;
            menuStrip1.Items.AddRange(new ToolStripItem[]
            {
                fileToolStripMenuItem, plotToolStripMenuItem, createToolStripMenuItem, viewToolStripMenuItem, revisionsToolStripMenuItem,
                toolsToolStripMenuItem, settingsToolStripMenuItem, helpToolStripMenuItem,
            });

            Menu(fileToolStripMenuItem, "fileToolStripMenuItem", "&File", null,
                openToolStripMenuItem, recentProjectsToolStripMenuItem, toolStripSeparator3, saveChangesToolStripMenuItem, closeToolStripMenuItem,
                toolStripSeparator4, exitToolStripMenuItem);
            fileToolStripMenuItem.DropDownOpening += fileToolStripMenuItem_DropDownOpening;
            Menu(openToolStripMenuItem, "openToolStripMenuItem", "&Open", null, projectToolStripMenuItem);
            Menu(projectToolStripMenuItem, "projectToolStripMenuItem", "&Project...", projectToolStripMenuItem_Click);
            Menu(recentProjectsToolStripMenuItem, "recentProjectsToolStripMenuItem", "&Recent Projects", null);
            recentProjectsToolStripMenuItem.DropDownItemClicked += recentProjectsToolStripMenuItem_DropDownItemClicked;
            Menu(saveChangesToolStripMenuItem, "saveChangesToolStripMenuItem", "&Save Changes", saveChangesToolStripMenuItem_Click);
            Menu(closeToolStripMenuItem, "closeToolStripMenuItem", "&Close Project", closeToolStripMenuItem_Click);
            Menu(exitToolStripMenuItem, "exitToolStripMenuItem", "E&xit", exitToolStripMenuItem_Click);

            Menu(plotToolStripMenuItem, "plotToolStripMenuItem", "&Plot", null,
                allSheetsToolStripMenuItem, plotMissingFilesToolStripMenuItem, allOutofDateSheetsToolStripMenuItem, toolStripSeparator18,
                sheetsBySheetSetToolStripMenuItem);
            Menu(allSheetsToolStripMenuItem, "allSheetsToolStripMenuItem", "All Sheets", allSheetsToolStripMenuItem_Click);
            Menu(plotMissingFilesToolStripMenuItem, "plotMissingFilesToolStripMenuItem", "Missing Plot Files", plotMissingFilesToolStripMenuItem_Click);
            Menu(allOutofDateSheetsToolStripMenuItem, "allOutofDateSheetsToolStripMenuItem", "All Out of Date Sheets", allOutofDateSheetsToolStripMenuItem_Click);
            Menu(sheetsBySheetSetToolStripMenuItem, "sheetsBySheetSetToolStripMenuItem", "Sheets by Sheet Set...", sheetsBySheetSetToolStripMenuItem_Click);

            Menu(createToolStripMenuItem, "createToolStripMenuItem", "&Create", null,
                createSheetIndexHTMLToolStripMenuItem, createProjectIndexXMLToolStripMenuItem, createProjectPDFToolStripMenuItem, toolStripSeparator9,
                createRevisionSheetNDXhtmToolStripMenuItem, createRevisionProjectpdfToolStripMenuItem, createRevisionpdfToolStripMenuItem);
            Menu(createSheetIndexHTMLToolStripMenuItem, "createSheetIndexHTMLToolStripMenuItem", "Sheet Index HTML", createSheetIndexHTMLToolStripMenuItem_Click);
            Menu(createProjectIndexXMLToolStripMenuItem, "createProjectIndexXMLToolStripMenuItem", "Project Index XML", createProjectIndexXMLToolStripMenuItem_Click);
            Menu(createProjectPDFToolStripMenuItem, "createProjectPDFToolStripMenuItem", "Project PDF", createProjectPDFToolStripMenuItem_Click);
            Menu(createRevisionSheetNDXhtmToolStripMenuItem, "createRevisionSheetNDXhtmToolStripMenuItem", "Revision Sheet Index HTML", createRevisionSheetNDXhtmToolStripMenuItem_Click);
            Menu(createRevisionProjectpdfToolStripMenuItem, "createRevisionProjectpdfToolStripMenuItem", "Revision Project PDF", createRevisionProjectpdfToolStripMenuItem_Click);
            Menu(createRevisionpdfToolStripMenuItem, "createRevisionpdfToolStripMenuItem", "Revision PDF", createRevisionpdfToolStripMenuItem_Click);

            Menu(viewToolStripMenuItem, "viewToolStripMenuItem", "&View", null,
                viewSheetIndexHTMLToolStripMenuItem, viewProjectPDFDocumentToolStripMenuItem, toolStripSeparator21, viewRevisionSheetNDXReportToolStripMenuItem,
                viewRevisionProjectpdfDocumentToolStripMenuItem, viewRevisionPDFToolStripMenuItem, toolStripSeparator1, errorLogToolStripMenuItem);
            Menu(viewSheetIndexHTMLToolStripMenuItem, "viewSheetIndexHTMLToolStripMenuItem", "Sheet Index HTML", viewSheetIndexHTMLToolStripMenuItem_Click);
            Menu(viewProjectPDFDocumentToolStripMenuItem, "viewProjectPDFDocumentToolStripMenuItem", "Project PDF", viewProjectPDFDocumentToolStripMenuItem_Click);
            Menu(viewRevisionSheetNDXReportToolStripMenuItem, "viewRevisionSheetNDXReportToolStripMenuItem", "Revision Sheet Index HTML", viewRevisionSheetNDXReportToolStripMenuItem_Click);
            Menu(viewRevisionProjectpdfDocumentToolStripMenuItem, "viewRevisionProjectpdfDocumentToolStripMenuItem", "Revision Project PDF", viewRevisionProjectpdfDocumentToolStripMenuItem_Click);
            Menu(viewRevisionPDFToolStripMenuItem, "viewRevisionPDFToolStripMenuItem", "Revision PDF", viewRevisionPDFToolStripMenuItem_Click);
            Menu(errorLogToolStripMenuItem, "errorLogToolStripMenuItem", "Error Log", errorLogToolStripMenuItem_Click);

            Menu(revisionsToolStripMenuItem, "revisionsToolStripMenuItem", "&Revisions", null, createNewRevisionToolStripMenuItem, addToCurrentRevisionToolStripMenuItem);
            revisionsToolStripMenuItem.DropDownOpening += revisionsToolStripMenuItem_DropDownOpening;
            Menu(createNewRevisionToolStripMenuItem, "createNewRevisionToolStripMenuItem", "Create New Revision", null);
            Menu(addToCurrentRevisionToolStripMenuItem, "addToCurrentRevisionToolStripMenuItem", "Add to Current Revision", null);

            Menu(toolsToolStripMenuItem, "toolsToolStripMenuItem", "&Tools", null,
                refreshToolStripMenuItem, toolStripSeparator12, foreignSheetsToolStripMenuItem, toolStripSeparator13, reportsToolStripMenuItem1,
                validationToolStripMenuItem);
            Menu(refreshToolStripMenuItem, "refreshToolStripMenuItem", "Refresh", refreshToolStripMenuItem_Click);
            Menu(foreignSheetsToolStripMenuItem, "foreignSheetsToolStripMenuItem", "Foreign Sheets", null, importForeignSheetsToolStripMenuItem, editForeignSheetsToolStripMenuItem);
            Menu(importForeignSheetsToolStripMenuItem, "importForeignSheetsToolStripMenuItem", "Import Foreign Sheets...", importForeignSheetsToolStripMenuItem_Click);
            Menu(editForeignSheetsToolStripMenuItem, "editForeignSheetsToolStripMenuItem", "Edit Foreign Sheets...", editForeignSheetsToolStripMenuItem_Click);
            Menu(reportsToolStripMenuItem1, "reportsToolStripMenuItem1", "Reports", null,
                allSheetsReportToolStripMenuItem, missingPlotFileReportToolStripMenuItem, outOfDatePlotFileReportToolStripMenuItem);
            Menu(allSheetsReportToolStripMenuItem, "allSheetsReportToolStripMenuItem", "All Sheets Report", allSheetsReportToolStripMenuItem_Click);
            Menu(missingPlotFileReportToolStripMenuItem, "missingPlotFileReportToolStripMenuItem", "Missing Plot Files Report", missingPlotFilesReportToolStripMenuItem_Click);
            Menu(outOfDatePlotFileReportToolStripMenuItem, "outOfDatePlotFileReportToolStripMenuItem", "Out of Date Plot Files Report", outOfDatePlotFilesReportToolStripMenuItem_Click);
            Menu(validationToolStripMenuItem, "validationToolStripMenuItem", "Validation", null,
                validatePlotFilesToolStripMenuItemold, validateProjectFilesToolStripMenuItem, validateSheetChangesToolStripMenuItem);
            Menu(validatePlotFilesToolStripMenuItemold, "validatePlotFilesToolStripMenuItem", "Validate Plot Files", validatePlotFilesToolStripMenuItem_Click);
            Menu(validateProjectFilesToolStripMenuItem, "validateProjectFilesToolStripMenuItem", "Validate Project Files", validateProjectFilesToolStripMenuItem_Click);
            Menu(validateSheetChangesToolStripMenuItem, "validateSheetChangesToolStripMenuItem", "Validate Sheet Changes", validateSheetChangesToolStripMenuItem_Click);

            Menu(settingsToolStripMenuItem, "settingsToolStripMenuItem", "&Settings", null, userSettingsToolStripMenuItem, menuViewToolbars);
            settingsToolStripMenuItem.DropDownOpening += settingsToolStripMenuItem_Popup;
            Menu(userSettingsToolStripMenuItem, "userSettingsToolStripMenuItem", "User Settings...", userSettingsToolStripMenuItem_Click);
            Menu(menuViewToolbars, "menuViewToolbars", "Toolbars", menuViewToolbars_Click);

            Menu(helpToolStripMenuItem, "helpToolStripMenuItem", "&Help", null, legendToolStripMenuItem, toolStripSeparator14, aboutToolStripMenuItem);
            Menu(legendToolStripMenuItem, "legendToolStripMenuItem", "Legend", legendToolStripMenuItem_Click);
            Menu(aboutToolStripMenuItem, "aboutToolStripMenuItem", "&About", aboutToolStripMenuItem_Click);

            // contextMenuStrip1: the sheet grid's menu
            contextMenuStrip1.Name = "contextMenuStrip1";
            contextMenuStrip1.Items.AddRange(new ToolStripItem[]
            {
                editToolStripMenuItem, toolStripSeparator5, addForeignSheetToolStripMenuItem, markAsObsoleteToolStripMenuItem, toolStripSeparator11,
                reOrderSheetsToolStripMenuItem, reNumberSheetsToolStripMenuItem, toolStripSeparator15, plotSelectedSheetsToolStripMenuItem,
            });
            contextMenuStrip1.Opening += contextMenuStrip1_Opening;
            Menu(editToolStripMenuItem, "editToolStripMenuItem", "Edit", null, editSelectedSheetsToolStripMenuItem, editSelectedCellsToolStripMenuItem);
            Menu(editSelectedSheetsToolStripMenuItem, "editSelectedSheetsToolStripMenuItem", "Edit Selected Sheets...", editSelectedSheetsToolStripMenuItem_Click);
            Menu(editSelectedCellsToolStripMenuItem, "editSelectedCellsToolStripMenuItem", "Edit Selected Cells", null);
            editSelectedCellsToolStripMenuItem.DropDownItemClicked += editSelectedCellsToolStripMenuItem_DropDownItemClicked;
            Menu(addForeignSheetToolStripMenuItem, "addForeignSheetToolStripMenuItem", "Add Foreign Sheet", null);
            Menu(markAsObsoleteToolStripMenuItem, "markAsObsoleteToolStripMenuItem", "Mark As Obsolete", null);
            Menu(reOrderSheetsToolStripMenuItem, "reOrderSheetsToolStripMenuItem", "Re-Order Sheets", null,
                moveUpToolStripMenuItem, moveDownToolStripMenuItem, toolStripSeparator7, cutSheetsToolStripMenuItem, insertCutSheetsToolStripMenuItem);
            Menu(moveUpToolStripMenuItem, "moveUpToolStripMenuItem", "Move Up", moveUpToolStripMenuItem_Click);
            Menu(moveDownToolStripMenuItem, "moveDownToolStripMenuItem", "Move Down", moveDownToolStripMenuItem_Click);
            Menu(cutSheetsToolStripMenuItem, "cutSheetsToolStripMenuItem", "Cut Sheets", cutSheetsToolStripMenuItem_Click);
            Menu(insertCutSheetsToolStripMenuItem, "insertCutSheetsToolStripMenuItem", "Insert Cut Sheets", insertCutSheetsToolStripMenuItem_Click);
            Menu(reNumberSheetsToolStripMenuItem, "reNumberSheetsToolStripMenuItem", "Re-Number Sheets...", reNumberSheetsToolStripMenuItem_Click);
            Menu(plotSelectedSheetsToolStripMenuItem, "plotSelectedSheetsToolStripMenuItem", "Plot Selected Sheets", null);

            folderBrowserDialog1.Description = "Select the Project Root Folder";
            folderBrowserDialog1.ShowNewFolderButton = false;
            openForeignFilesDialog.Multiselect = true;
            openForeignFilesDialog.Title = "Select Foreign Sheet Files";
            openForeignFilesDialog.Filter = "PDF files (*.pdf)|*.pdf|All files (*.*)|*.*";

            // The tool bar: Open, Save, Plot, Sheet Index, Project Index, Project PDF, Foreign Sheets, Unplotted Sheets
            toolBar.Name = "toolBar";
            toolBar.ImageList = toolBarImageList;
            toolBar.Appearance = ToolBarAppearance.Flat;
            toolBar.ShowToolTips = true;
            toolBar.Buttons.AddRange(new[]
            {
                OpenToolBarButton, SaveToolBarButton, PlotToolBarButton, SheetNDXhtmToolBarButton, ProjectIndexXmlToolBarButton,
                ProjectPDFToolBarButton, ForeignSheetsToolBarButton, UnPlottedSheetsReportToolBarButton,
            });
            string[] tips = { "Open Project", "Save Changes", "Plot All Sheets", "Create Sheet Index HTML", "Create Project Index XML", "Create Project PDF", "Import Foreign Sheets", "Unplotted Sheets Report" };
            for (int i = 0; i < toolBar.Buttons.Count; i++)
            {
                toolBar.Buttons[i].ImageIndex = i;
                toolBar.Buttons[i].ToolTipText = tips[i];
            }
            toolBar.ButtonClick += toolBar_ButtonClick;

            // Sheet sets: the project's .dst files, checked to show their sheets
            listViewDSTFiles.Name = "listViewDSTFiles";
            listViewDSTFiles.CheckBoxes = true;
            listViewDSTFiles.View = View.Details;
            listViewDSTFiles.FullRowSelect = true;
            listViewDSTFiles.Columns.AddRange(new[] { FileName, FilePath, Description });
            FileName.Text = "File Name";
            FileName.Width = 160;
            FilePath.Text = "File Path";
            FilePath.Width = 240;
            Description.Text = "Description";
            Description.Width = 200;
            listViewDSTFiles.Location = new Point(6, 19);
            listViewDSTFiles.Size = new Size(380, 170);
            listViewDSTFiles.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            listViewDSTFiles.ItemChecked += listViewDSTFiles_ItemChecked;

            SetButton(btnSelectAllSheetSets, "btnSelectAllSheetSets", "Select All", new Point(6, 195), btnSelectAllSheetSets_Click);
            SetButton(btnDeselectAllSheetSets, "btnDeselectAllSheetSets", "Deselect All", new Point(96, 195), btnDeselectAllSheetSets_Click);
            SetButton(btnInvertSheetSetSelection, "btnInvertSheetSetSelection", "Invert", new Point(186, 195), btnInvertSheetSetSelection_Click);
            foreach (Button b in new[] { btnSelectAllSheetSets, btnDeselectAllSheetSets, btnInvertSheetSetSelection })
                b.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;

            groupBoxSheetSets.Name = "groupBoxSheetSets";
            groupBoxSheetSets.Text = "Sheet Sets";
            groupBoxSheetSets.Dock = DockStyle.Fill;
            groupBoxSheetSets.Controls.AddRange(new Control[] { listViewDSTFiles, btnSelectAllSheetSets, btnDeselectAllSheetSets, btnInvertSheetSetSelection });

            // Sheet components (subsets)
            treeViewComponents.Name = "treeViewComponents";
            treeViewComponents.Dock = DockStyle.Fill;
            treeViewComponents.ImageList = imageListComponents;
            treeViewComponents.ShowNodeToolTips = true;
            treeViewComponents.AfterSelect += treeViewComponents_AfterSelect;
            treeViewComponents.NodeMouseClick += treeViewComponments_NodeMouseClick;
            groupBoxSubsets.Name = "groupBoxSubsets";
            groupBoxSubsets.Text = "Sheet Components";
            groupBoxSubsets.Dock = DockStyle.Fill;
            groupBoxSubsets.Controls.Add(treeViewComponents);

            splitContainer2.Name = "splitContainer2";
            splitContainer2.Dock = DockStyle.Fill;
            splitContainer2.Orientation = Orientation.Vertical;
            splitContainer2.Panel1.Controls.Add(groupBoxSheetSets);
            splitContainer2.Panel2.Controls.Add(groupBoxSubsets);

            // The sheet grid, bound to a List<ECSO_SheetData> (its DataSource) through these columns
            eCSOSubSetDataBindingSource.DataSource = typeof(ECSO_SubSetData);
            subSetDataListBindingSource.DataSource = eCSOSubSetDataBindingSource;
            subSetDataListBindingSource.DataMember = "SubSetDataList";
            dataGridViewSheets.Name = "dataGridViewSheets";
            dataGridViewSheets.AutoGenerateColumns = false;
            dataGridViewSheets.AllowUserToAddRows = false;
            dataGridViewSheets.AllowUserToDeleteRows = false;
            dataGridViewSheets.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dataGridViewSheets.ContextMenuStrip = contextMenuStrip1;
            dataGridViewSheets.Location = new Point(6, 19);
            dataGridViewSheets.Size = new Size(1150, 300);
            dataGridViewSheets.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            SheetOrder = TextColumn("SheetOrder", "Order", true);
            MarkedAsObsolete = CheckColumn("MarkedAsObsolete", "Obsolete", true);
            SheetNumber = TextColumn("SheetNumber", "Sheet Number", false);
            SheetTitle = TextColumn("SheetTitle", "Sheet Title", false);
            SheetName = TextColumn("SheetName", "Sheet Name", false);
            SheetDescription = TextColumn("SheetDescription", "Sheet Description", false);
            OriginalSheetNumber = TextColumn("OriginalSheetNumber", "Original Sheet Number", true);
            OriginalSheetTitle = TextColumn("OriginalSheetTitle", "Original Sheet Title", true);
            OriginalSheetName = TextColumn("OriginalSheetName", "Original Sheet Name", true);
            OriginalComponentName = ComboColumn("OriginalComponentName", "Original Component Name");
            OriginalComponentName.ReadOnly = true;
            SheetLayoutName = TextColumn("SheetLayoutName", "Layout", true);
            ComponentName = ComboColumn("ComponentName", "Component Name");
            AllowPlotting = CheckColumn("AllowPlotting", "Allow Plotting", false);
            Signed = CheckColumn("Signed", "Signed", true);
            FPID1 = TextColumn("FPID1", "FPID1", false);
            FPID2 = TextColumn("FPID2", "FPID2", false);
            FPID3 = TextColumn("FPID3", "FPID3", false);
            County1 = ComboColumn("County1", "County1");
            County2 = ComboColumn("County2", "County2");
            County3 = ComboColumn("County3", "County3");
            RoadNumber = TextColumn("RoadNumber", "Road #", false);
            ProjectDescription = TextColumn("ProjectDescription", "Project Description", false);
            StructProjectName = TextColumn("StructProjectName", "Structures Project Name", false);
            DstFilePath = TextColumn("DstFilePath", "Sheet Set File", true);
            DstCreateDate = TextColumn("DstCreateDate", "Sheet Set Created", true);
            DstModifiedDate = TextColumn("DstModifiedDate", "Sheet Set Modified", true);
            DwgFilePath = TextColumn("DwgFilePath", "Drawing File", true);
            DwgCreateDate = TextColumn("DwgCreateDate", "Drawing Created", true);
            DwgModifiedDate = TextColumn("DwgModifiedDate", "Drawing Modified", true);
            PlotFilePath = TextColumn("PlotFilePath", "Plot File", true);
            PlotFileCreateDateStr = TextColumn("PlotFileCreateDateStr", "Plot File Created", true);
            PlotFileModifiedDateStr = TextColumn("PlotFileModifiedDateStr", "Plot File Modified", true);
            DesignedBy = TextColumn("DesignedBy", "Designed By", false);
            DesignCheckedBy = TextColumn("DesignCheckedBy", "Design Checked By", false);
            DrawnBy = TextColumn("DrawnBy", "Drawn By", false);
            DrawingCheckedBy = TextColumn("DrawingCheckedBy", "Drawing Checked By", false);
            ESignature = TextColumn("ESignature", "E-Signature", true);
            dataGridViewSheets.Columns.AddRange(new DataGridViewColumn[]
            {
                SheetOrder, MarkedAsObsolete, SheetNumber, SheetTitle, SheetName, SheetDescription, OriginalSheetNumber, OriginalSheetTitle,
                OriginalSheetName, OriginalComponentName, SheetLayoutName, ComponentName, AllowPlotting, Signed, FPID1, FPID2, FPID3,
                County1, County2, County3, RoadNumber, ProjectDescription, StructProjectName, DstFilePath, DstCreateDate, DstModifiedDate,
                DwgFilePath, DwgCreateDate, DwgModifiedDate, PlotFilePath, PlotFileCreateDateStr, PlotFileModifiedDateStr,
                DesignedBy, DesignCheckedBy, DrawnBy, DrawingCheckedBy, ESignature,
            });
            dataGridViewSheets.CellEndEdit += dataGridViewSheets_CellEndEdit;
            dataGridViewSheets.CellValidating += dataGridViewSheets_CellValidating;
            dataGridViewSheets.CellValueChanged += dataGridViewSheets_CellValueChanged;
            dataGridViewSheets.ColumnHeaderMouseClick += dataGridViewSheets_ColumnHeaderMouseClick;
            dataGridViewSheets.CurrentCellDirtyStateChanged += dataGridViewSheets_CurrentCellDirtyStateChanged;
            dataGridViewSheets.DataError += dataGridViewSheets_DataError;
            dataGridViewSheets.EditingControlShowing += dataGridViewSheets_EditingControlShowing;
            dataGridViewSheets.SelectionChanged += dataGridViewSheets_SelectionChanged;
            dataGridViewSheets.CellContentClick += dataGridViewSheets_CellContentClick;

            SetLabel(lblSheetDisplayedTotal, "lblSheetDisplayedTotal", "Sheets Displayed: ", new Point(6, 327));
            SetLabel(lblSheetsSelectedTotal, "lblSheetsSelectedTotal", "Sheets Selected: ", new Point(160, 327));
            SetLabel(lblCurrentRevision, "lblCurrentRevision", "Current Revision #:", new Point(320, 327));
            txtNewCellValue.Name = "txtNewCellValue";
            txtNewCellValue.Location = new Point(480, 324);
            txtNewCellValue.Size = new Size(160, 20);
            txtNewCellValue.Visible = false;
            chboxShowObsolete.Name = "chboxShowObsolete";
            chboxShowObsolete.Text = "Show Obsolete";
            chboxShowObsolete.Location = new Point(660, 325);
            chboxShowObsolete.AutoSize = true;
            SetButton(btnSelectAllSheets, "btnSelectAllSheets", "Select All", new Point(820, 322), btnSelectAllSheets_Click);
            SetButton(btnDeselectAllSheets, "btnDeselectAllSheets", "Deselect All", new Point(910, 322), btnDeselectAllSheets_Click);
            SetButton(btnInvertSheetSelection, "btnInvertSheetSelection", "Invert", new Point(1000, 322), btnInvertSheetSelection_Click);
            foreach (Control c in new Control[] { lblSheetDisplayedTotal, lblSheetsSelectedTotal, lblCurrentRevision, txtNewCellValue, chboxShowObsolete, btnSelectAllSheets, btnDeselectAllSheets, btnInvertSheetSelection })
                c.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;

            groupBoxSheets.Name = "groupBoxSheets";
            groupBoxSheets.Text = "Sheets";
            groupBoxSheets.Dock = DockStyle.Fill;
            groupBoxSheets.Controls.AddRange(new Control[] { dataGridViewSheets, lblSheetDisplayedTotal, lblSheetsSelectedTotal, lblCurrentRevision, txtNewCellValue, chboxShowObsolete, btnSelectAllSheets, btnDeselectAllSheets, btnInvertSheetSelection });

            splitContainer1.Name = "splitContainer1";
            splitContainer1.Dock = DockStyle.Fill;
            splitContainer1.Orientation = Orientation.Horizontal;
            splitContainer1.SplitterDistance = 230;
            splitContainer1.Panel1.Controls.Add(splitContainer2);
            splitContainer1.Panel2.Controls.Add(groupBoxSheets);

            tabSheetOrganizer.Name = "tabSheetOrganizer";
            tabSheetOrganizer.Text = "Sheet Organizer";
            tabSheetOrganizer.Controls.Add(splitContainer1);
            tabControlLayout.Name = "tabControlLayout";
            tabControlLayout.TabPages.Add(tabSheetOrganizer);
            tabControlLayout.Location = new Point(0, 56);
            tabControlLayout.Size = new Size(1184, 612);
            tabControlLayout.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            SetButton(btnSaveChanges, "btnSaveChanges", "Save Changes", new Point(950, 680), btnSaveChanges_Click);
            SetButton(btnExit, "btnExit", "Exit", new Point(1080, 680), btnExit_Click);
            btnSaveChanges.Width = 120;
            foreach (Button b in new[] { btnSaveChanges, btnExit })
                b.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

            projectStatusStrip.Name = "projectStatusStrip";
            projectStatusStrip.Items.AddRange(new ToolStripItem[] { projectToolStripStatusLabel, toolStripStatusLabel1 });
            projectToolStripStatusLabel.Name = "projectToolStripStatusLabel";
            projectToolStripStatusLabel.Text = "Project:";
            toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            toolStripStatusLabel1.Text = "";

            // MainMenu
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(1184, 740);
            Controls.Add(tabControlLayout);
            Controls.Add(btnSaveChanges);
            Controls.Add(btnExit);
            Controls.Add(projectStatusStrip);
            Controls.Add(toolBar);
            Controls.Add(menuStrip1);
            MainMenuStrip = menuStrip1;
            Name = "MainMenu";
            Text = "SheetSet Organizer";
            StartPosition = FormStartPosition.CenterScreen;
            FormClosing += MainMenu_FormClosing;
            Load += MainMenu_Load;
            ResumeLayout(false);
            PerformLayout();
        }

        private static void Menu(ToolStripMenuItem item, string name, string text, EventHandler click, params ToolStripItem[] items)
        {
            item.Name = name;
            item.Text = text;
            if (click != null) item.Click += click;
            if (items.Length > 0) item.DropDownItems.AddRange(items);
        }

        private static DataGridViewTextBoxColumn TextColumn(string property, string header, bool readOnly) =>
            new DataGridViewTextBoxColumn { Name = property, DataPropertyName = property, HeaderText = header, ReadOnly = readOnly };

        private static DataGridViewComboBoxColumn ComboColumn(string property, string header) =>
            new DataGridViewComboBoxColumn { Name = property, DataPropertyName = property, HeaderText = header, FlatStyle = FlatStyle.Flat };

        private static DataGridViewCheckBoxColumn CheckColumn(string property, string header, bool readOnly) =>
            new DataGridViewCheckBoxColumn { Name = property, DataPropertyName = property, HeaderText = header, ReadOnly = readOnly };

        private static void SetButton(Button button, string name, string text, Point location, EventHandler click)
        {
            button.Name = name;
            button.Text = text;
            button.Location = location;
            button.Size = new Size(85, 23);
            button.Click += click;
        }

        private static void SetLabel(Label label, string name, string text, Point location)
        {
            label.Name = name;
            label.Text = text;
            label.Location = location;
            label.AutoSize = true;
        }
    }
}

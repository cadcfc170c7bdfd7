/*
 * Builds the main window in code. It creates the controls, sets their text, size and anchors, and
 * hooks up their events to handlers kept in other files. It then nests the sheet-set and component
 * boxes in splitContainer2, places that split above the sheet grid in splitContainer1, and puts
 * the whole layout on one tab of the form. Layout stays suspended until the end, so the form
 * arranges its controls only once. Small helpers fill in the repeated column, button and label
 * settings.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using PELTELIN.CADD.Civil3D.Core;

namespace SheetSetOrganizerCore
{
    /// <summary>
    /// The window's controls, written from the fields MainMenu.FieldsAndProjectLoading.cs declares and the handlers the other
    /// MainMenu files hold: the File and Edit menus, the sheet sets list (checked to show their sheets), the sheet
    /// components tree, the sheet grid with its context menu, the sheet and sheet-set selection buttons, Create
    /// Project PDF, Save Changes and Exit, and the status bar.
    /// </summary>
    public partial class MainMenu
    {
        /// <summary>
        /// The Container is created first so that the tooltip, the image lists, the binding source
        /// and the context menu all belong to it.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            menuStrip1 = new MenuStrip();
            fileToolStripMenuItem = new ToolStripMenuItem();
            openToolStripMenuItem = new ToolStripMenuItem();
            projectToolStripMenuItem = new ToolStripMenuItem();
            recentProjectsToolStripMenuItem = new ToolStripMenuItem();
            toolStripSeparator3 = new ToolStripSeparator();
            saveChangesToolStripMenuItem = new ToolStripMenuItem();
            closeToolStripMenuItem = new ToolStripMenuItem();
            toolStripSeparator4 = new ToolStripSeparator();
            exitToolStripMenuItem = new ToolStripMenuItem();
            toolStripSeparator6 = new ToolStripSeparator();
            toolStripSeparator2 = new ToolStripSeparator();
            editToolStripMenuItem1 = new ToolStripMenuItem();
            editSheetsToolStripMenuItem = new ToolStripMenuItem();
            selectedSheetsToolStripMenuItem = new ToolStripMenuItem();
            selectedCellsToolStripMenuItem = new ToolStripMenuItem();
            reOrderSheetsToolStripMenuItem1 = new ToolStripMenuItem();
            moveUpToolStripMenuItem1 = new ToolStripMenuItem();
            moveDownToolStripMenuItem1 = new ToolStripMenuItem();
            cutSheetsToolStripMenuItem1 = new ToolStripMenuItem();
            insertCutSheetsToolStripMenuItem1 = new ToolStripMenuItem();
            reNumberSheetsToolStripMenuItem1 = new ToolStripMenuItem();
            contextMenuStrip1 = new ContextMenuStrip(components);
            editToolStripMenuItem = new ToolStripMenuItem();
            editSelectedSheetsToolStripMenuItem = new ToolStripMenuItem();
            editSelectedCellsToolStripMenuItem = new ToolStripMenuItem();
            toolStripSeparator5 = new ToolStripSeparator();
            reOrderSheetsToolStripMenuItem = new ToolStripMenuItem();
            moveUpToolStripMenuItem = new ToolStripMenuItem();
            moveDownToolStripMenuItem = new ToolStripMenuItem();
            toolStripSeparator7 = new ToolStripSeparator();
            cutSheetsToolStripMenuItem = new ToolStripMenuItem();
            insertCutSheetsToolStripMenuItem = new ToolStripMenuItem();
            reNumberSheetsToolStripMenuItem = new ToolStripMenuItem();
            folderBrowserDialog1 = new FolderBrowserDialog();
            openFileDialog1 = new OpenFileDialog();
            tabControlLayout = new TabControl();
            tabSheetOrganizer = new TabPage();
            treeViewNodeToolTip = new ToolTip(components);
            MainMenubgrdWorker = new BackgroundWorker();
            imageListComponents = new ImageList(components);
            toolBarImageList = new ImageList(components);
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
            eCSOSheetDataBindingSource = new BindingSource(components);
            lblSheetDisplayedTotal = new Label();
            lblSheetsSelectedTotal = new Label();
            lblCurrentRevision = new Label();
            txtNewCellValue = new TextBox();
            btnSelectAllSheets = new Button();
            btnDeselectAllSheets = new Button();
            btnInvertSheetSelection = new Button();
            btnCreateProjectPdf = new Button();
            btnSaveChanges = new Button();
            btnExit = new Button();
            projectStatusStrip = new StatusStrip();
            projectToolStripStatusLabel = new ToolStripStatusLabel();
            toolStripStatusLabel1 = new ToolStripStatusLabel();

            SuspendLayout();

            // Images of the components tree: 0 a component without checked sheet sets, 1 the project or a
            // component with sheets in the checked sets.
            imageListComponents.ImageSize = new Size(16, 16);
            imageListComponents.Images.Add(new Bitmap(16, 16));
            imageListComponents.Images.Add(new Bitmap(16, 16));

            // menuStrip1: File and Edit
            menuStrip1.Items.AddRange(new ToolStripItem[] { fileToolStripMenuItem, editToolStripMenuItem1 });
            menuStrip1.Name = "menuStrip1";
            menuStrip1.Dock = DockStyle.Top;

            fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            fileToolStripMenuItem.Text = "&File";
            fileToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[]
            {
                openToolStripMenuItem, recentProjectsToolStripMenuItem, toolStripSeparator3, saveChangesToolStripMenuItem,
                closeToolStripMenuItem, toolStripSeparator4, exitToolStripMenuItem,
            });
            fileToolStripMenuItem.DropDownOpening += fileToolStripMenuItem_DropDownOpening;

            openToolStripMenuItem.Name = "openToolStripMenuItem";
            openToolStripMenuItem.Text = "&Open";
            openToolStripMenuItem.DropDownItems.Add(projectToolStripMenuItem);
            projectToolStripMenuItem.Name = "projectToolStripMenuItem";
            projectToolStripMenuItem.Text = "&Project...";
            projectToolStripMenuItem.Click += projectToolStripMenuItem_Click;

            recentProjectsToolStripMenuItem.Name = "recentProjectsToolStripMenuItem";
            recentProjectsToolStripMenuItem.Text = "&Recent Projects";
            recentProjectsToolStripMenuItem.DropDownItemClicked += recentProjectsToolStripMenuItem_DropDownItemClicked;

            saveChangesToolStripMenuItem.Name = "saveChangesToolStripMenuItem";
            saveChangesToolStripMenuItem.Text = "&Save Changes";
            saveChangesToolStripMenuItem.Click += saveChangesToolStripMenuItem_Click;

            closeToolStripMenuItem.Name = "closeToolStripMenuItem";
            closeToolStripMenuItem.Text = "&Close Project";
            closeToolStripMenuItem.Click += closeToolStripMenuItem_Click;

            exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            exitToolStripMenuItem.Text = "E&xit";
            exitToolStripMenuItem.Click += exitToolStripMenuItem_Click;

            editToolStripMenuItem1.Name = "editToolStripMenuItem1";
            editToolStripMenuItem1.Text = "&Edit";
            editToolStripMenuItem1.DropDownItems.AddRange(new ToolStripItem[] { editSheetsToolStripMenuItem, reOrderSheetsToolStripMenuItem1, reNumberSheetsToolStripMenuItem1 });

            editSheetsToolStripMenuItem.Name = "editSheetsToolStripMenuItem";
            editSheetsToolStripMenuItem.Text = "Edit Sheets";
            editSheetsToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { selectedSheetsToolStripMenuItem, selectedCellsToolStripMenuItem });
            selectedSheetsToolStripMenuItem.Name = "selectedSheetsToolStripMenuItem";
            selectedSheetsToolStripMenuItem.Text = "Selected Sheets...";
            selectedSheetsToolStripMenuItem.Click += editSelectedSheetsToolStripMenuItem_Click;
            selectedCellsToolStripMenuItem.Name = "selectedCellsToolStripMenuItem";
            selectedCellsToolStripMenuItem.Text = "Selected Cells";
            selectedCellsToolStripMenuItem.DropDownItemClicked += editSelectedCellsToolStripMenuItem_DropDownItemClicked;

            reOrderSheetsToolStripMenuItem1.Name = "reOrderSheetsToolStripMenuItem1";
            reOrderSheetsToolStripMenuItem1.Text = "Re-Order Sheets";
            reOrderSheetsToolStripMenuItem1.DropDownItems.AddRange(new ToolStripItem[] { moveUpToolStripMenuItem1, moveDownToolStripMenuItem1, cutSheetsToolStripMenuItem1, insertCutSheetsToolStripMenuItem1 });
            moveUpToolStripMenuItem1.Name = "moveUpToolStripMenuItem1";
            moveUpToolStripMenuItem1.Text = "Move Up";
            moveUpToolStripMenuItem1.Click += moveUpToolStripMenuItem_Click;
            moveDownToolStripMenuItem1.Name = "moveDownToolStripMenuItem1";
            moveDownToolStripMenuItem1.Text = "Move Down";
            moveDownToolStripMenuItem1.Click += moveDownToolStripMenuItem_Click;
            cutSheetsToolStripMenuItem1.Name = "cutSheetsToolStripMenuItem1";
            cutSheetsToolStripMenuItem1.Text = "Cut Sheets";
            cutSheetsToolStripMenuItem1.Click += cutSheetsToolStripMenuItem_Click;
            insertCutSheetsToolStripMenuItem1.Name = "insertCutSheetsToolStripMenuItem1";
            insertCutSheetsToolStripMenuItem1.Text = "Insert Cut Sheets";
            insertCutSheetsToolStripMenuItem1.Click += insertCutSheetsToolStripMenuItem_Click;
            reNumberSheetsToolStripMenuItem1.Name = "reNumberSheetsToolStripMenuItem1";
            reNumberSheetsToolStripMenuItem1.Text = "Re-Number Sheets...";
            reNumberSheetsToolStripMenuItem1.Click += reNumberSheetsToolStripMenuItem_Click;

            // contextMenuStrip1: the sheet grid's menu
            contextMenuStrip1.Name = "contextMenuStrip1";
            contextMenuStrip1.Items.AddRange(new ToolStripItem[] { editToolStripMenuItem, toolStripSeparator5, reOrderSheetsToolStripMenuItem, reNumberSheetsToolStripMenuItem });
            contextMenuStrip1.Opening += contextMenuStrip1_Opening;
            editToolStripMenuItem.Name = "editToolStripMenuItem";
            editToolStripMenuItem.Text = "Edit";
            editToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { editSelectedSheetsToolStripMenuItem, editSelectedCellsToolStripMenuItem });
            editSelectedSheetsToolStripMenuItem.Name = "editSelectedSheetsToolStripMenuItem";
            editSelectedSheetsToolStripMenuItem.Text = "Edit Selected Sheets...";
            editSelectedSheetsToolStripMenuItem.Click += editSelectedSheetsToolStripMenuItem_Click;
            editSelectedCellsToolStripMenuItem.Name = "editSelectedCellsToolStripMenuItem";
            editSelectedCellsToolStripMenuItem.Text = "Edit Selected Cells";
            editSelectedCellsToolStripMenuItem.DropDownItemClicked += editSelectedCellsToolStripMenuItem_DropDownItemClicked;
            reOrderSheetsToolStripMenuItem.Name = "reOrderSheetsToolStripMenuItem";
            reOrderSheetsToolStripMenuItem.Text = "Re-Order Sheets";
            reOrderSheetsToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { moveUpToolStripMenuItem, moveDownToolStripMenuItem, toolStripSeparator7, cutSheetsToolStripMenuItem, insertCutSheetsToolStripMenuItem });
            moveUpToolStripMenuItem.Name = "moveUpToolStripMenuItem";
            moveUpToolStripMenuItem.Text = "Move Up";
            moveUpToolStripMenuItem.Click += moveUpToolStripMenuItem_Click;
            moveDownToolStripMenuItem.Name = "moveDownToolStripMenuItem";
            moveDownToolStripMenuItem.Text = "Move Down";
            moveDownToolStripMenuItem.Click += moveDownToolStripMenuItem_Click;
            cutSheetsToolStripMenuItem.Name = "cutSheetsToolStripMenuItem";
            cutSheetsToolStripMenuItem.Text = "Cut Sheets";
            cutSheetsToolStripMenuItem.Click += cutSheetsToolStripMenuItem_Click;
            insertCutSheetsToolStripMenuItem.Name = "insertCutSheetsToolStripMenuItem";
            insertCutSheetsToolStripMenuItem.Text = "Insert Cut Sheets";
            insertCutSheetsToolStripMenuItem.Click += insertCutSheetsToolStripMenuItem_Click;
            reNumberSheetsToolStripMenuItem.Name = "reNumberSheetsToolStripMenuItem";
            reNumberSheetsToolStripMenuItem.Text = "Re-Number Sheets...";
            reNumberSheetsToolStripMenuItem.Click += reNumberSheetsToolStripMenuItem_Click;

            folderBrowserDialog1.Description = "Select the Project Root Folder";
            folderBrowserDialog1.ShowNewFolderButton = false;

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
            eCSOSheetDataBindingSource.DataSource = typeof(ECSO_SheetData);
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
            SheetNumber = TextColumn("SheetNumber", "Sheet Number", false);
            SheetTitle = TextColumn("SheetTitle", "Sheet Title", false);
            SheetName = TextColumn("SheetName", "Sheet Name", false);
            SheetDescription = TextColumn("SheetDescription", "Sheet Description", false);
            ComponentName = ComboColumn("ComponentName", "Component Name");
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
            DwgFilePath = TextColumn("DwgFilePath", "Drawing File", true);
            DesignedBy = TextColumn("DesignedBy", "Designed By", false);
            DesignCheckedBy = TextColumn("DesignCheckedBy", "Design Checked By", false);
            DrawnBy = TextColumn("DrawnBy", "Drawn By", false);
            DrawingCheckedBy = TextColumn("DrawingCheckedBy", "Drawing Checked By", false);
            dataGridViewSheets.Columns.AddRange(new DataGridViewColumn[]
            {
                SheetOrder, SheetNumber, SheetTitle, SheetName, SheetDescription, ComponentName, FPID1, FPID2, FPID3,
                County1, County2, County3, RoadNumber, ProjectDescription, StructProjectName, DstFilePath, DwgFilePath,
                DesignedBy, DesignCheckedBy, DrawnBy, DrawingCheckedBy,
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
            SetLabel(lblSheetsSelectedTotal, "lblSheetsSelectedTotal", "Sheets Selected: ", new Point(200, 327));
            SetLabel(lblCurrentRevision, "lblCurrentRevision", "Current Revision #:", new Point(400, 327));
            lblCurrentRevision.Visible = false;
            txtNewCellValue.Name = "txtNewCellValue";
            txtNewCellValue.Location = new Point(600, 324);
            txtNewCellValue.Size = new Size(200, 20);
            txtNewCellValue.Visible = false;
            SetButton(btnSelectAllSheets, "btnSelectAllSheets", "Select All", new Point(820, 322), btnSelectAllSheets_Click);
            SetButton(btnDeselectAllSheets, "btnDeselectAllSheets", "Deselect All", new Point(910, 322), btnDeselectAllSheets_Click);
            SetButton(btnInvertSheetSelection, "btnInvertSheetSelection", "Invert", new Point(1000, 322), btnInvertSheetSelection_Click);
            foreach (Control c in new Control[] { lblSheetDisplayedTotal, lblSheetsSelectedTotal, lblCurrentRevision, txtNewCellValue, btnSelectAllSheets, btnDeselectAllSheets, btnInvertSheetSelection })
                c.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;

            groupBoxSheets.Name = "groupBoxSheets";
            groupBoxSheets.Text = "Sheets";
            groupBoxSheets.Dock = DockStyle.Fill;
            groupBoxSheets.Controls.AddRange(new Control[] { dataGridViewSheets, lblSheetDisplayedTotal, lblSheetsSelectedTotal, lblCurrentRevision, txtNewCellValue, btnSelectAllSheets, btnDeselectAllSheets, btnInvertSheetSelection });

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
            tabControlLayout.Location = new Point(0, 28);
            tabControlLayout.Size = new Size(1184, 640);
            tabControlLayout.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            SetButton(btnCreateProjectPdf, "btnCreateProjectPdf", "Create Project PDF", new Point(820, 680), btnCreateProjectPdf_Click);
            SetButton(btnSaveChanges, "btnSaveChanges", "Save Changes", new Point(950, 680), btnSaveChanges_Click);
            SetButton(btnExit, "btnExit", "Exit", new Point(1080, 680), btnExit_Click);
            btnCreateProjectPdf.Width = 120;
            btnSaveChanges.Width = 120;
            foreach (Button b in new[] { btnCreateProjectPdf, btnSaveChanges, btnExit })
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
            Controls.Add(btnCreateProjectPdf);
            Controls.Add(btnSaveChanges);
            Controls.Add(btnExit);
            Controls.Add(projectStatusStrip);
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

        /// <summary>
        /// The same string is used as the column's Name and its DataPropertyName, so the column
        /// binds to that ECSO_SheetData property and can be found by that name.
        /// </summary>
        private static DataGridViewTextBoxColumn TextColumn(string property, string header, bool readOnly) =>
            new DataGridViewTextBoxColumn { Name = property, DataPropertyName = property, HeaderText = header, ReadOnly = readOnly };

        private static DataGridViewComboBoxColumn ComboColumn(string property, string header) =>
            new DataGridViewComboBoxColumn { Name = property, DataPropertyName = property, HeaderText = header, FlatStyle = FlatStyle.Flat };

        /// <summary>
        /// Every button starts at 85 by 23 pixels, and callers can widen it afterwards, as Create
        /// Project PDF and Save Changes are widened to 120. The handler is added with +=, so
        /// calling this twice on one button wires the handler twice.
        /// </summary>
        private static void SetButton(Button button, string name, string text, Point location, EventHandler click)
        {
            button.Name = name;
            button.Text = text;
            button.Location = location;
            button.Size = new Size(85, 23);
            button.Click += click;
        }

        /// <summary>
        /// AutoSize lets the label's width follow its text when that text changes.
        /// </summary>
        private static void SetLabel(Label label, string name, string text, Point location)
        {
            label.Name = name;
            label.Text = text;
            label.Location = location;
            label.AutoSize = true;
        }
    }
}

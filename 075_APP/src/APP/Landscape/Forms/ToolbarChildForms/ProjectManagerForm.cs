/*
 * Lets the user browse landscape items one category at a time in three grids: Global items from
 * App.GlobalDocument, Project items from App.ProjectDocument and Design File items from
 * App.DgnDocument. Choosing a category rebuilds CategoryItemsDS. LoadCategoryItems turns each
 * document's Item nodes into a DataTable whose extra columns come from the global category's Field
 * definitions, and BuildDataGrid binds each table to its grid through a locked DataView and a
 * table style. Adding global items to the project goes through the clipboard: CopyRows writes the
 * selected global rows as tab-separated text, PasteRows appends them to the project table, and
 * SaveLandscapeProjectDocument writes that table back into the project XML and saves the file.
 * Design-file items are fetched by sending a stripped copy of the global document to the host
 * through App.SendMessage and parsing the XML it replies with.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using System.Data;

using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation;

namespace APP.Landscape.Forms.ToolbarChildForms
{
    /// <summary>
    /// Tool window tied to App.MainForm: a close request only hides it, and a resize asks the main
    /// form to reposition its child forms.
    /// </summary>
    internal class ProjectManagerForm : System.Windows.Forms.Form
    {
        private System.Windows.Forms.TabControl tabControl;
        private System.Windows.Forms.TabPage tabPageGlobal;
        private System.Windows.Forms.Button btnInfo;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.DataGrid dgGlobalItems;
        private System.Windows.Forms.TabPage tabPageProject;
        private System.Windows.Forms.Button btnSettings;
        private System.Windows.Forms.Button btnRemove;
        /// <summary>
        /// Exposed as internal; its DataSource is the DataView that BuildDataGrid binds over the
        /// ProjectCategoryItems table, and DeleteRows, UpdateCategoryItemCount and
        /// btnSettings_Click all cast it back to DataView.
        /// </summary>
        internal System.Windows.Forms.DataGrid dgProjectItems;
        private System.Windows.Forms.ComboBox cboCategories;

        /// <summary>
        /// Host object through which every XML document, the project save path, the temp folder,
        /// the messaging call and MainForm are reached; the constructor sets it before Load runs.
        /// </summary>
        internal Application App;

        /// <summary>
        /// Holds one table per tab, named GlobalCategoryItems, ProjectCategoryItems and
        /// DgnCategoryItems, all for the category shown in cboCategories. It is replaced by a new
        /// DataSet whenever the category changes or the interface is rebuilt, so unsaved rows do
        /// not survive a category switch.
        /// </summary>
        private System.Data.DataSet CategoryItemsDS;
        /// <summary>
        /// Mirrors cboCategories.SelectedIndex and is written on each category change.
        /// </summary>
        private int SelectedCategory = 0;

        private System.Windows.Forms.StatusBar statusBar1;
        private System.Windows.Forms.StatusBarPanel statusBarPanelCount;
        private System.Windows.Forms.StatusBarPanel statusBarPanelMsg;
        private System.Windows.Forms.StatusBarPanel statusBarPanelFiller;
        private System.Windows.Forms.Button btnPlaceGlobalItem;
        private System.Windows.Forms.Button btnPlaceProjectItem;
        private System.Windows.Forms.TabPage tabPageDesignFile;
        /// <summary>
        /// Design File grid; only its table carries the hidden unique_id column that
        /// btnDgnItemInfo_Click reads.
        /// </summary>
        internal System.Windows.Forms.DataGrid dgDgnItems;
        private System.Windows.Forms.Button btnDgnAdd;
        private System.Windows.Forms.Button btnDgnItemInfo;
        /// <summary>
        /// Designer container released in Dispose; it stays null unless components are added to it.
        /// </summary>
        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.Button btnDgnPlaceItem;
        private System.Windows.Forms.Button btnDgnRefresh;
        private System.Windows.Forms.Button btnDgnMatchItem;
        private System.Windows.Forms.Button btnGenerateReport;
        /// <summary>
        /// Windows message codes for the start and end of a user move or resize loop, compared
        /// against m.Msg in WndProc.
        /// </summary>
        private int WM_ENTERSIZEMOVE = 0x0231;
        private int WM_EXITSIZEMOVE = 0x0232;

        /// <summary>
        /// Set by SizeChanged during a move/resize loop and cleared when the next loop starts. As a
        /// result, child forms are repositioned once, at the end of a drag, and only when the size
        /// changed; a pure move leaves it false.
        /// </summary>
        private bool BoundsChanged = false;
        /// <summary>
        /// Stores the host before InitializeComponent; item data is loaded later, in
        /// ProjectManagerForm_Load.
        /// </summary>
        internal ProjectManagerForm(Application app)
        {
            this.App = app;
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the controls and wires every event handler used below. The tab pages are added
        /// in the order Global, Design File, Project, so tabControl.SelectedIndex = 2 elsewhere
        /// selects the Project page even though that page's TabIndex is 1. All three grids share
        /// the same 695x306 layout with a button row beneath, and the Project page starts hidden.
        /// </summary>
        private void InitializeComponent()
        {
            this.tabControl = new System.Windows.Forms.TabControl();
            this.tabPageGlobal = new System.Windows.Forms.TabPage();
            this.btnPlaceGlobalItem = new System.Windows.Forms.Button();
            this.btnInfo = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.dgGlobalItems = new System.Windows.Forms.DataGrid();
            this.tabPageDesignFile = new System.Windows.Forms.TabPage();
            this.btnGenerateReport = new System.Windows.Forms.Button();
            this.btnDgnMatchItem = new System.Windows.Forms.Button();
            this.btnDgnRefresh = new System.Windows.Forms.Button();
            this.btnDgnItemInfo = new System.Windows.Forms.Button();
            this.btnDgnAdd = new System.Windows.Forms.Button();
            this.btnDgnPlaceItem = new System.Windows.Forms.Button();
            this.dgDgnItems = new System.Windows.Forms.DataGrid();
            this.tabPageProject = new System.Windows.Forms.TabPage();
            this.btnPlaceProjectItem = new System.Windows.Forms.Button();
            this.btnSettings = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.dgProjectItems = new System.Windows.Forms.DataGrid();
            this.cboCategories = new System.Windows.Forms.ComboBox();
            this.statusBar1 = new System.Windows.Forms.StatusBar();
            this.statusBarPanelMsg = new System.Windows.Forms.StatusBarPanel();
            this.statusBarPanelCount = new System.Windows.Forms.StatusBarPanel();
            this.statusBarPanelFiller = new System.Windows.Forms.StatusBarPanel();
            this.tabControl.SuspendLayout();
            this.tabPageGlobal.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgGlobalItems)).BeginInit();
            this.tabPageDesignFile.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgDgnItems)).BeginInit();
            this.tabPageProject.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgProjectItems)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanelMsg)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanelCount)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanelFiller)).BeginInit();
            this.SuspendLayout();
            // 
            // tabControl
            // 
            this.tabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl.Controls.Add(this.tabPageGlobal);
            this.tabControl.Controls.Add(this.tabPageDesignFile);
            this.tabControl.Controls.Add(this.tabPageProject);
            this.tabControl.Location = new System.Drawing.Point(6, 40);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(712, 376);
            this.tabControl.TabIndex = 4;
            // 
            // tabPageGlobal
            // 
            this.tabPageGlobal.Controls.Add(this.btnPlaceGlobalItem);
            this.tabPageGlobal.Controls.Add(this.btnInfo);
            this.tabPageGlobal.Controls.Add(this.btnAdd);
            this.tabPageGlobal.Controls.Add(this.dgGlobalItems);
            this.tabPageGlobal.Location = new System.Drawing.Point(4, 22);
            this.tabPageGlobal.Name = "tabPageGlobal";
            this.tabPageGlobal.Size = new System.Drawing.Size(704, 350);
            this.tabPageGlobal.TabIndex = 0;
            this.tabPageGlobal.Text = "Global";
            // 
            // btnPlaceGlobalItem
            // 
            this.btnPlaceGlobalItem.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.btnPlaceGlobalItem.Location = new System.Drawing.Point(8, 318);
            this.btnPlaceGlobalItem.Name = "btnPlaceGlobalItem";
            this.btnPlaceGlobalItem.Size = new System.Drawing.Size(94, 28);
            this.btnPlaceGlobalItem.TabIndex = 4;
            this.btnPlaceGlobalItem.Text = "&Place Item";
            this.btnPlaceGlobalItem.Click += new System.EventHandler(this.btnPlaceGlobalItem_Click);
            // 
            // btnInfo
            // 
            this.btnInfo.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnInfo.Location = new System.Drawing.Point(622, 318);
            this.btnInfo.Name = "btnInfo";
            this.btnInfo.Size = new System.Drawing.Size(73, 28);
            this.btnInfo.TabIndex = 3;
            this.btnInfo.Text = "&Item Info";
            this.btnInfo.Click += new System.EventHandler(this.btnInfo_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnAdd.Location = new System.Drawing.Point(495, 318);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(120, 28);
            this.btnAdd.TabIndex = 2;
            this.btnAdd.Text = "&Add to Project";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // dgGlobalItems
            // 
            this.dgGlobalItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgGlobalItems.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.dgGlobalItems.DataMember = "";
            this.dgGlobalItems.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgGlobalItems.Location = new System.Drawing.Point(5, 7);
            this.dgGlobalItems.Name = "dgGlobalItems";
            this.dgGlobalItems.Size = new System.Drawing.Size(695, 306);
            this.dgGlobalItems.TabIndex = 0;
            this.dgGlobalItems.DoubleClick += new System.EventHandler(this.dgGlobalItems_DoubleClick);
            this.dgGlobalItems.Paint += new System.Windows.Forms.PaintEventHandler(this.dgGlobalItems_Paint);
            // 
            // tabPageDesignFile
            // 
            this.tabPageDesignFile.Controls.Add(this.btnGenerateReport);
            this.tabPageDesignFile.Controls.Add(this.btnDgnMatchItem);
            this.tabPageDesignFile.Controls.Add(this.btnDgnRefresh);
            this.tabPageDesignFile.Controls.Add(this.btnDgnItemInfo);
            this.tabPageDesignFile.Controls.Add(this.btnDgnAdd);
            this.tabPageDesignFile.Controls.Add(this.btnDgnPlaceItem);
            this.tabPageDesignFile.Controls.Add(this.dgDgnItems);
            this.tabPageDesignFile.Location = new System.Drawing.Point(4, 22);
            this.tabPageDesignFile.Name = "tabPageDesignFile";
            this.tabPageDesignFile.Size = new System.Drawing.Size(704, 350);
            this.tabPageDesignFile.TabIndex = 2;
            this.tabPageDesignFile.Text = "Design File";
            // 
            // btnGenerateReport
            // 
            this.btnGenerateReport.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.btnGenerateReport.Location = new System.Drawing.Point(307, 318);
            this.btnGenerateReport.Name = "btnGenerateReport";
            this.btnGenerateReport.Size = new System.Drawing.Size(121, 28);
            this.btnGenerateReport.TabIndex = 12;
            this.btnGenerateReport.Text = "&Generate Report";
            this.btnGenerateReport.Click += new System.EventHandler(this.btnGenerateReport_Click);
            // 
            // btnDgnMatchItem
            // 
            this.btnDgnMatchItem.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.btnDgnMatchItem.Location = new System.Drawing.Point(207, 318);
            this.btnDgnMatchItem.Name = "btnDgnMatchItem";
            this.btnDgnMatchItem.Size = new System.Drawing.Size(94, 28);
            this.btnDgnMatchItem.TabIndex = 11;
            this.btnDgnMatchItem.Text = "&Match Item";
            this.btnDgnMatchItem.Click += new System.EventHandler(this.btnDgnMatchItem_Click);
            // 
            // btnDgnRefresh
            // 
            this.btnDgnRefresh.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.btnDgnRefresh.Location = new System.Drawing.Point(8, 318);
            this.btnDgnRefresh.Name = "btnDgnRefresh";
            this.btnDgnRefresh.Size = new System.Drawing.Size(94, 28);
            this.btnDgnRefresh.TabIndex = 10;
            this.btnDgnRefresh.Text = "&Refresh";
            this.btnDgnRefresh.Click += new System.EventHandler(this.btnDgnRefresh_Click);
            // 
            // btnDgnItemInfo
            // 
            this.btnDgnItemInfo.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnDgnItemInfo.Location = new System.Drawing.Point(622, 318);
            this.btnDgnItemInfo.Name = "btnDgnItemInfo";
            this.btnDgnItemInfo.Size = new System.Drawing.Size(73, 28);
            this.btnDgnItemInfo.TabIndex = 9;
            this.btnDgnItemInfo.Text = "&Item Info";
            this.btnDgnItemInfo.Click += new System.EventHandler(this.btnDgnItemInfo_Click);
            // 
            // btnDgnAdd
            // 
            this.btnDgnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnDgnAdd.Location = new System.Drawing.Point(495, 318);
            this.btnDgnAdd.Name = "btnDgnAdd";
            this.btnDgnAdd.Size = new System.Drawing.Size(120, 28);
            this.btnDgnAdd.TabIndex = 8;
            this.btnDgnAdd.Text = "&Add to Project";
            this.btnDgnAdd.Click += new System.EventHandler(this.btnDgnAdd_Click);
            // 
            // btnDgnPlaceItem
            // 
            this.btnDgnPlaceItem.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.btnDgnPlaceItem.Location = new System.Drawing.Point(107, 318);
            this.btnDgnPlaceItem.Name = "btnDgnPlaceItem";
            this.btnDgnPlaceItem.Size = new System.Drawing.Size(94, 28);
            this.btnDgnPlaceItem.TabIndex = 7;
            this.btnDgnPlaceItem.Text = "&Place New";
            this.btnDgnPlaceItem.Click += new System.EventHandler(this.btnDgnPlaceItem_Click);
            // 
            // dgDgnItems
            // 
            this.dgDgnItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgDgnItems.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.dgDgnItems.DataMember = "";
            this.dgDgnItems.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgDgnItems.Location = new System.Drawing.Point(5, 7);
            this.dgDgnItems.Name = "dgDgnItems";
            this.dgDgnItems.Size = new System.Drawing.Size(695, 306);
            this.dgDgnItems.TabIndex = 3;
            this.dgDgnItems.DoubleClick += new System.EventHandler(this.dgDgnItems_DoubleClick);
            this.dgDgnItems.Paint += new System.Windows.Forms.PaintEventHandler(this.dgDgnItems_Paint);
            // 
            // tabPageProject
            // 
            this.tabPageProject.Controls.Add(this.btnPlaceProjectItem);
            this.tabPageProject.Controls.Add(this.btnSettings);
            this.tabPageProject.Controls.Add(this.btnRemove);
            this.tabPageProject.Controls.Add(this.dgProjectItems);
            this.tabPageProject.Location = new System.Drawing.Point(4, 22);
            this.tabPageProject.Name = "tabPageProject";
            this.tabPageProject.Size = new System.Drawing.Size(704, 350);
            this.tabPageProject.TabIndex = 1;
            this.tabPageProject.Text = "Project";
            this.tabPageProject.Visible = false;
            // 
            // btnPlaceProjectItem
            // 
            this.btnPlaceProjectItem.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.btnPlaceProjectItem.Location = new System.Drawing.Point(8, 318);
            this.btnPlaceProjectItem.Name = "btnPlaceProjectItem";
            this.btnPlaceProjectItem.Size = new System.Drawing.Size(94, 28);
            this.btnPlaceProjectItem.TabIndex = 6;
            this.btnPlaceProjectItem.Text = "&Place Item";
            this.btnPlaceProjectItem.Click += new System.EventHandler(this.btnPlaceProjectItem_Click);
            // 
            // btnSettings
            // 
            this.btnSettings.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnSettings.Location = new System.Drawing.Point(622, 318);
            this.btnSettings.Name = "btnSettings";
            this.btnSettings.Size = new System.Drawing.Size(73, 28);
            this.btnSettings.TabIndex = 5;
            this.btnSettings.Text = "&Settings";
            this.btnSettings.Click += new System.EventHandler(this.btnSettings_Click);
            // 
            // btnRemove
            // 
            this.btnRemove.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnRemove.Location = new System.Drawing.Point(487, 318);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Size = new System.Drawing.Size(128, 28);
            this.btnRemove.TabIndex = 4;
            this.btnRemove.Text = "&Remove from Project";
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // dgProjectItems
            // 
            this.dgProjectItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgProjectItems.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.dgProjectItems.DataMember = "";
            this.dgProjectItems.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgProjectItems.Location = new System.Drawing.Point(5, 7);
            this.dgProjectItems.Name = "dgProjectItems";
            this.dgProjectItems.Size = new System.Drawing.Size(695, 306);
            this.dgProjectItems.TabIndex = 2;
            this.dgProjectItems.DoubleClick += new System.EventHandler(this.dgProjectItems_DoubleClick);
            this.dgProjectItems.Paint += new System.Windows.Forms.PaintEventHandler(this.dgProjectItems_Paint);
            // 
            // cboCategories
            // 
            this.cboCategories.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCategories.Location = new System.Drawing.Point(8, 12);
            this.cboCategories.Name = "cboCategories";
            this.cboCategories.Size = new System.Drawing.Size(226, 21);
            this.cboCategories.TabIndex = 5;
            this.cboCategories.SelectedIndexChanged += new System.EventHandler(this.cboCategories_SelectedIndexChanged);
            // 
            // statusBar1
            // 
            this.statusBar1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.statusBar1.Location = new System.Drawing.Point(0, 420);
            this.statusBar1.Name = "statusBar1";
            this.statusBar1.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
                                                                                           this.statusBarPanelMsg,
                                                                                           this.statusBarPanelCount,
                                                                                           this.statusBarPanelFiller});
            this.statusBar1.ShowPanels = true;
            this.statusBar1.Size = new System.Drawing.Size(721, 26);
            this.statusBar1.TabIndex = 6;
            this.statusBar1.Text = "statusBar1";
            // 
            // statusBarPanelMsg
            // 
            this.statusBarPanelMsg.Alignment = System.Windows.Forms.HorizontalAlignment.Right;
            this.statusBarPanelMsg.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
            this.statusBarPanelMsg.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None;
            this.statusBarPanelMsg.Text = "Project Category Item Count:";
            this.statusBarPanelMsg.Width = 620;
            // 
            // statusBarPanelCount
            // 
            this.statusBarPanelCount.Alignment = System.Windows.Forms.HorizontalAlignment.Right;
            this.statusBarPanelCount.Text = "0";
            this.statusBarPanelCount.Width = 75;
            // 
            // statusBarPanelFiller
            // 
            this.statusBarPanelFiller.Alignment = System.Windows.Forms.HorizontalAlignment.Right;
            this.statusBarPanelFiller.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None;
            this.statusBarPanelFiller.Width = 10;
            // 
            // ProjectManagerForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(721, 446);
            this.Controls.Add(this.statusBar1);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.cboCategories);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ProjectManagerForm";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Project Manager";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.ProjectManagerForm_Closing);
            this.SizeChanged += new System.EventHandler(this.ProjectManagerForm_SizeChanged);
            this.Load += new System.EventHandler(this.ProjectManagerForm_Load);
            this.Activated += new System.EventHandler(this.ProjectManagerForm_Activated);
            this.tabControl.ResumeLayout(false);
            this.tabPageGlobal.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgGlobalItems)).EndInit();
            this.tabPageDesignFile.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgDgnItems)).EndInit();
            this.tabPageProject.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgProjectItems)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanelMsg)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanelCount)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanelFiller)).EndInit();
            this.ResumeLayout(false);

        }

        //---WNDPROC---
        [System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name="FullTrust")]
        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // Entering a move/resize loop clears the flag, so only size changes made during this
            // loop count.
            if (m.Msg == WM_ENTERSIZEMOVE)
            {
                BoundsChanged = false;
            }
            if (m.Msg == WM_EXITSIZEMOVE)
            {
                // Resizes during the loop raised SizeChanged and set the flag; without this check
                // every plain move would also reposition the child forms.
                if (BoundsChanged)
                {
                    App.MainForm.MoveChildForms();
                }
            }

            // Every message, including these two, is still passed on for the form's normal
            // handling.
            base.WndProc(ref m);
        }

        private void ProjectManagerForm_Load(object sender, System.EventArgs e)
        {
            // Sends the host a "SetAppWindowOwned:" message carrying this window's handle as
            // decimal text.
            App.SendMessage("SetAppWindowOwned:" + this.Handle.ToString());
            this.Text = "Project Manager" + " ("
                        + BRIVABEX.Versioning.VersionInformation.FullVersion + ")";
            // Created before RebuildInterface so CategoryItemsDS is not null afterwards, even when
            // the global document has no categories and RebuildInterface returns before making its
            // own DataSet.
            CategoryItemsDS = new DataSet("CategoryItemsDS");
            RebuildInterface();
        }

        private void ProjectManagerForm_Activated(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Cancelling the close keeps the form and its loaded tables alive;
        /// App.MainForm.HideProjectManager is called to hide it instead.
        /// </summary>
        private void ProjectManagerForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            App.MainForm.HideProjectManager();
            e.Cancel = true;
        }

        private void ProjectManagerForm_SizeChanged(object sender, System.EventArgs e)
        {
            BoundsChanged = true;
        }

        /// <summary>
        /// Writes the project grid's rows back into the project XML under the category shown in
        /// cboCategories, then saves the whole project document. The ProjectCategoryItems table
        /// must exist in CategoryItemsDS; the null check only covers a DataSet that was never
        /// created. Each row becomes one Item element built by CreateItemNode, so after the call
        /// the XML list matches the table row for row.
        /// </summary>
        internal void SaveLandscapeProjectDocument()
        {
            if (CategoryItemsDS == null) { return; }

            // Accepting changes drops rows that DeleteRows marked Deleted; reading values from a
            // deleted row throws, so this must run before the loop below.
            CategoryItemsDS.AcceptChanges();
            CategoryItemsDS.Tables["ProjectCategoryItems"].AcceptChanges();

            XmlNode ItemsNode = SelectItemsNode(cboCategories.Text, "Project");
            // Clearing InnerText removes every existing Item child, so the loop rebuilds the full
            // list and rows removed from the table vanish from the file.
            if (ItemsNode != null) { ItemsNode.InnerText = ""; }

            DataTable dt = CategoryItemsDS.Tables["ProjectCategoryItems"];
            foreach (DataRow dr in dt.Rows)
            {
                XmlNode ItemNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(ItemsNode, "Item");
                CreateItemNode(ItemNode, dr);
            }

            // Every category is written, not just this one, because the whole XmlDocument is saved
            // to App.ProjectDocumentPath.
            App.ProjectDocument.Save(App.ProjectDocumentPath);
        }

        /// <summary>
        /// Serialises one table row into an Item element: five fixed columns become attributes, and
        /// every column from index 5 on becomes a Field with name and value attributes. display_id
        /// is not written because LoadCategoryItems rebuilds it from ref_id.
        /// </summary>
        private void CreateItemNode(XmlNode item_node, System.Data.DataRow item_row)
        {
            BRIVABEX.Helpers.XmlHelper.AppendAttribute(item_node, "ref_id", item_row["ref_id"].ToString());
            BRIVABEX.Helpers.XmlHelper.AppendAttribute(item_node, "shortcut", item_row["Shortcut"].ToString());
            BRIVABEX.Helpers.XmlHelper.AppendAttribute(item_node, "settings_group", item_row["SettingsGroup"].ToString());
            BRIVABEX.Helpers.XmlHelper.AppendAttribute(item_node, "setting_name", item_row["Setting"].ToString());
            BRIVABEX.Helpers.XmlHelper.AppendAttribute(item_node, "obsolete", item_row["ObsoleteFlag"].ToString());

            XmlNode FieldsNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(item_node, "Fields");

            int column_count = item_row.Table.Columns.Count;
            // In the project table index 5 is ObsoleteFlag, so that flag is also written as a
            // Field; LoadCategoryItems later assigns it again by column name with the same value.
            // The columns after it are the category fields in global definition order.
            for (int i = 5; i < column_count; i++)
            {
                XmlNode FieldNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(FieldsNode, "Field");

                BRIVABEX.Helpers.XmlHelper.AppendAttribute(FieldNode, "name", item_row.Table.Columns[i].ColumnName);
                // Values go through ToString, so a Boolean column is stored as "True" or "False"
                // and an Int32 as decimal text, forms that LoadCategoryItems can parse back.
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(FieldNode, "value", item_row[item_row.Table.Columns[i].ColumnName].ToString());
            }
        }

        /// <summary>
        /// Turns a ref_id into the four-digit ID shown in the grids. "7" gives "0007" and "12345"
        /// stays "12345". Text that int.Parse rejects, such as "A1" or a value beyond Int32, gives
        /// "0000", and an empty ref_id gives "".
        /// </summary>
        private string BuildDisplayID(string ref_id)
        {
            string display_id = "";

            if (ref_id.Length > 0)
            {
                try
                {
                    int id = int.Parse(ref_id);
                    display_id = id.ToString("0000");
                }
                catch
                {
                    display_id = "0000";
                }
            }

            return display_id;
        }

        /// <summary>
        /// Binds one grid to its table for root_name "Global", "Project" or "Dgn" and gives it a
        /// table style; any other name leaves every grid untouched. The fixed columns come first,
        /// in the same order as the table built by LoadCategoryItems, followed by one column per
        /// Field of the category in the global document. For the Global grid this keeps grid cell
        /// positions in step with table column positions, which CopyRows relies on.
        /// </summary>
        private void BuildDataGrid(string root_name)
        {
            System.Windows.Forms.DataGridTextBoxColumn dgTextBoxColumn;
            System.Windows.Forms.DataGridBoolColumn dgBoolColumn;
            System.Data.DataView dv = null;
            System.Windows.Forms.DataGrid dg = null;
            string table_name = "";

            if (root_name.CompareTo("Global") == 0)
            {
                dg = dgGlobalItems;
                table_name = "GlobalCategoryItems";
            }
            if (root_name.CompareTo("Project") == 0)
            {
                dg = dgProjectItems;
                table_name = "ProjectCategoryItems";
            }
            if (root_name.CompareTo("Dgn") == 0)
            {
                dg = dgDgnItems;
                table_name = "DgnCategoryItems";
            }
            if (dg == null) { return; }

            dv = new System.Data.DataView(CategoryItemsDS.Tables[table_name]);

            // The view forbids adding, deleting and editing rows, so the grid cannot change the
            // table even though ReadOnly is false below; DeleteRows lifts AllowDelete only while
            // it deletes.
            dv.AllowNew = false;
            dv.AllowDelete = false;
            dv.AllowEdit = false;
            dg.DataSource = dv;
            dg.AllowSorting = true;
            dg.ReadOnly = false;

            //---
            System.Windows.Forms.DataGridTableStyle dgTableStyle = new System.Windows.Forms.DataGridTableStyle();
            // The style is applied only because MappingName equals the bound table's name.
            dgTableStyle.MappingName = table_name;
            //---
            dgTableStyle.RowHeadersVisible = false;
            dgTableStyle.AllowSorting = true;
            dgTableStyle.AlternatingBackColor = Color.Azure;

            dgTextBoxColumn = new APP.Landscape.Controls.DataGrid.DataGridColoredTextBoxColumn();
            dgTextBoxColumn.MappingName = "ref_id";
            dgTextBoxColumn.HeaderText = "ID";
            // Width 0 keeps ref_id in the style as a grid cell that CopyRows still reads, but
            // hides it; display_id is what the user sees.
            dgTextBoxColumn.Width = 0;
            dgTextBoxColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left;
            dgTextBoxColumn.ReadOnly = true;
            dgTableStyle.GridColumnStyles.Add(dgTextBoxColumn);

            dgTextBoxColumn = new APP.Landscape.Controls.DataGrid.DataGridColoredTextBoxColumn();
            dgTextBoxColumn.MappingName = "display_id";
            dgTextBoxColumn.HeaderText = "ID";
            dgTextBoxColumn.Width = 75;
            dgTextBoxColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left;
            dgTextBoxColumn.ReadOnly = true;
            dgTableStyle.GridColumnStyles.Add(dgTextBoxColumn);

            dgTextBoxColumn = new APP.Landscape.Controls.DataGrid.DataGridColoredTextBoxColumn();
            dgTextBoxColumn.MappingName = "Shortcut";
            dgTextBoxColumn.HeaderText = "Shortcut";
            // Shortcut is visible only on the Project tab; on Global and Dgn it is present but
            // zero width.
            if (root_name.CompareTo("Project") == 0)
            {
                dgTextBoxColumn.Width = 75;
            }
            else
            {
                dgTextBoxColumn.Width = 0;
            }
            dgTextBoxColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left;
            dgTextBoxColumn.ReadOnly = false;
            dgTableStyle.GridColumnStyles.Add(dgTextBoxColumn);

            dgTextBoxColumn = new APP.Landscape.Controls.DataGrid.DataGridColoredTextBoxColumn();
            dgTextBoxColumn.MappingName = "SettingsGroup";
            dgTextBoxColumn.HeaderText = "Settings Group";
            dgTextBoxColumn.Width = 175;
            dgTextBoxColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left;
            dgTextBoxColumn.ReadOnly = false;
            dgTableStyle.GridColumnStyles.Add(dgTextBoxColumn);

            dgTextBoxColumn = new APP.Landscape.Controls.DataGrid.DataGridColoredTextBoxColumn();
            dgTextBoxColumn.MappingName = "Setting";
            dgTextBoxColumn.HeaderText = "Setting";
            dgTextBoxColumn.Width = 175;
            dgTextBoxColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left;
            dgTextBoxColumn.ReadOnly = false;
            dgTableStyle.GridColumnStyles.Add(dgTextBoxColumn);

            dgBoolColumn = new System.Windows.Forms.DataGridBoolColumn();
            dgBoolColumn.MappingName = "ObsoleteFlag";
            dgBoolColumn.HeaderText = "Obsolete";
            dgBoolColumn.Width = 70;
            dgBoolColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Center;
            dgBoolColumn.ReadOnly = false;
            dgTableStyle.GridColumnStyles.Add(dgBoolColumn);

            // unique_id exists only in the Dgn table (see LoadCategoryItems), so its hidden
            // zero-width column is added only here.
            if (root_name.CompareTo("Dgn") == 0)
            {
                dgTextBoxColumn = new APP.Landscape.Controls.DataGrid.DataGridColoredTextBoxColumn();
                dgTextBoxColumn.MappingName = "unique_id";
                dgTextBoxColumn.HeaderText = "unique_id";
                dgTextBoxColumn.Width = 0;
                dgTextBoxColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left;
                dgTextBoxColumn.ReadOnly = true;
                dgTableStyle.GridColumnStyles.Add(dgTextBoxColumn);
            }

            // Field definitions always come from the global document, for all three grids,
            // matching the columns LoadCategoryItems creates for every table.
            XmlNodeList FieldNodeList = SelectFieldNodes(cboCategories.Text, "Global");
            foreach (XmlNode fld_node in FieldNodeList)
            {
                string fldName = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(fld_node, "name");
                string fldType = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(fld_node, "type");
                string fldWidth = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(fld_node, "col_width");
                string fldInDataGrid = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(fld_node, "show_in_datagrid");
                string fldUserEdit = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(fld_node, "useredit");
                // Upper-casing makes the type match case-insensitive, so "Text" and "TEXT" both
                // give a text column; a type other than the four handled here gets no column.
                fldType = fldType.ToUpper();

                // A col_width that is missing or not an integer leaves 0, which hides the field's
                // column.
                int col_width = 0;
                try { col_width = int.Parse(fldWidth); }
                catch { }

                try { bool inDataGrid = bool.Parse(fldInDataGrid); }
                catch { }

                try { bool UserEdit = bool.Parse(fldUserEdit); }
                catch { }

                if (fldType == "TEXT")
                {
                    dgTextBoxColumn = new APP.Landscape.Controls.DataGrid.DataGridColoredTextBoxColumn();
                    dgTextBoxColumn.MappingName = fldName;
                    dgTextBoxColumn.HeaderText = fldName;
                    dgTextBoxColumn.Width = col_width;
                    dgTextBoxColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left;
                    dgTextBoxColumn.ReadOnly = false;
                    dgTableStyle.GridColumnStyles.Add(dgTextBoxColumn);
                }

                if (fldType == "NUMBER")
                {
                    dgTextBoxColumn = new APP.Landscape.Controls.DataGrid.DataGridColoredTextBoxColumn();
                    dgTextBoxColumn.MappingName = fldName;
                    dgTextBoxColumn.HeaderText = fldName;
                    dgTextBoxColumn.Width = col_width;
                    dgTextBoxColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left;
                    dgTextBoxColumn.ReadOnly = false;
                    dgTableStyle.GridColumnStyles.Add(dgTextBoxColumn);
                }

                if (fldType == "BOOLEAN")
                {
                    dgBoolColumn = new System.Windows.Forms.DataGridBoolColumn();
                    dgBoolColumn.MappingName = fldName;
                    dgBoolColumn.HeaderText = fldName;
                    dgBoolColumn.Width = col_width;
                    dgBoolColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Center;
                    dgBoolColumn.ReadOnly = false;
                    dgTableStyle.GridColumnStyles.Add(dgBoolColumn);
                }

                // A TEXTLIST field gets a combo-box column whose choices are the inner texts of
                // the field's Options/Option children, held in a one-column table; the same string
                // serves as both display and stored value.
                if (fldType == "TEXTLIST")
                {
                    System.Data.DataTable dt = new System.Data.DataTable();

                    BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, "Option", "System.String");

                    System.Data.DataView view = new System.Data.DataView(dt);
                    System.Xml.XmlNodeList OptionList = fld_node.SelectNodes("./Options/Option");
                    foreach (System.Xml.XmlNode OptionNode in OptionList)
                    {
                        System.Data.DataRowView dv1 = view.AddNew();
                        dv1["Option"] = OptionNode.InnerText;
                        dv1.EndEdit();
                    }
                    APP.Landscape.Controls.DataGrid.DataGridComboBoxColumn col = new APP.Landscape.Controls.DataGrid.DataGridComboBoxColumn();
                    col.MappingName = fldName;
                    col.HeaderText = fldName;
                    col.Width = col_width;
                    col.ColumnComboBox.DataSource = view;
                    col.ColumnComboBox.DisplayMember = "Option";
                    col.ColumnComboBox.ValueMember = "Option";

                    // The style's row height follows the combo box height so the combo fits every
                    // row; with several TEXTLIST fields the last one sets it.
                    dgTableStyle.PreferredRowHeight = col.ColumnComboBox.Height;
                    dgTableStyle.GridColumnStyles.Add(col);
                }

            } //-- end foreach

            // Clearing first leaves this new style as the grid's only style when the grid is
            // rebuilt after a category change.
            dg.TableStyles.Clear();
            dg.TableStyles.Add(dgTableStyle);

            dg.Refresh();
            // Marks the rows of every table in the DataSet as unchanged after binding.
            CategoryItemsDS.AcceptChanges();
        }

        /// <summary>
        /// Builds the DataTable for root_name's document and adds it to CategoryItemsDS. The
        /// columns are, in order, ref_id, display_id, Shortcut, SettingsGroup, Setting and
        /// ObsoleteFlag, then unique_id for Dgn only, then one column per Field of the category in
        /// the global document. CreateItemNode and btnDgnMatchItem_Click start their field loops at
        /// index 5. Any early return leaves the table out of the DataSet.
        /// </summary>
        private void LoadCategoryItems(string root_name)
        {
            string table_name = "";

            if (root_name.CompareTo("Global") == 0)
            {
                table_name = "GlobalCategoryItems";
            }
            if (root_name.CompareTo("Project") == 0)
            {
                table_name = "ProjectCategoryItems";
            }
            if (root_name.CompareTo("Dgn") == 0)
            {
                table_name = "DgnCategoryItems";
            }
            if (table_name == "") { return; }

            System.Data.DataTable dt = new System.Data.DataTable(table_name);

            BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, "ref_id", "System.String", false, true, false); //-- unique
            //--
            BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, "display_id", "System.String");
            BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, "Shortcut", "System.String");
            BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, "SettingsGroup", "System.String");
            BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, "Setting", "System.String");
            BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, "ObsoleteFlag", "System.Boolean",
                false, false, false, true, false);
            if (root_name.CompareTo("Dgn") == 0)
            {
                BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, "unique_id", "System.String", false, true, false); //-- unique
            }
            //--

            XmlNodeList FieldNodeList = SelectFieldNodes(cboCategories.Text, "Global");
            // The list is null only if the query threw; an empty list still yields a table with
            // just the fixed columns.
            if (FieldNodeList == null) { return; }

            foreach (XmlNode fld_node in FieldNodeList)
            {
                string fldName = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(fld_node, "name");
                string fldType = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(fld_node, "type");
                fldType = fldType.ToUpper();

                // Column types follow the field type: NUMBER gives Int32, BOOLEAN gives Boolean,
                // and TEXT and TEXTLIST give String.
                if (fldType == "TEXT") { BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, fldName, "System.String"); }
                if (fldType == "NUMBER") { BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, fldName, "System.Int32"); }
                if (fldType == "BOOLEAN")
                {
                    BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, fldName, "System.Boolean",
                        false, false, false, true, false);
                }
                if (fldType == "TEXTLIST") { BRIVABEX.Helpers.DataHelper.AddNewDataColumn(dt, fldName, "System.String"); }
            }
            if (dt.Columns.Count <= 0) { return; }

            System.Data.DataView dv = new System.Data.DataView(dt);

            //---
            XmlNodeList ItemNodeList = SelectItemNodes(cboCategories.Text, root_name);
            if (ItemNodeList == null) { return; }

            // Rows come from root_name's own document, but their columns came from the global
            // definitions above, so a project or design-file Item can fill only fields the global
            // category declares.
            foreach (XmlNode item_node in ItemNodeList)
            {
                // AddNew on the view creates a row that joins dt when EndEdit is called.
                System.Data.DataRowView dr = dv.AddNew();
                string ref_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "ref_id");
                string shortcut = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "shortcut");
                string settings_group = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "settings_group");
                string setting_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "setting_name");
                string obsolete = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "obsolete");

                dr["ref_id"] = ref_id;
                // For example, ref_id "42" displays as "0042".
                dr["display_id"] = BuildDisplayID(ref_id);
                dr["Shortcut"] = shortcut;
                dr["Setting"] = setting_name;
                dr["SettingsGroup"] = settings_group;
                // The obsolete attribute must parse with bool.Parse ("true", "False" and so on).
                // Any other value throws out of this method, and the table is then never added to
                // the DataSet.
                dr["ObsoleteFlag"] = bool.Parse(obsolete);
                if (root_name.CompareTo("Dgn") == 0)
                {
                    string unique_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "unique_id");
                    dr["unique_id"] = unique_id;
                }

                XmlNodeList FieldList = SelectItemFieldNodes(item_node);
                if (FieldList != null)
                {
                    foreach (XmlNode fld_node in FieldList)
                    {
                        string fldName = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(fld_node, "name");
                        string fldValue = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(fld_node, "value");
                        // A value that does not fit its column (for example "abc" for a NUMBER
                        // field), or a name with no matching column, is dropped and the column
                        // keeps its default.
                        try { dr[fldName] = fldValue; }
                        catch { }
                    }
                    dr.EndEdit();
                }

            }
            // The table enters CategoryItemsDS under table_name only here, after all rows are
            // filled; BuildDataGrid, PasteRows and SaveLandscapeProjectDocument look it up by that
            // name.
            CategoryItemsDS.Tables.Add(dt);
        }

        /// <summary>
        /// Reloads the category list from the global document and rebuilds all three grids for the
        /// first category. Clearing the items leaves the index at -1, so setting SelectedIndex to 0
        /// raises cboCategories_SelectedIndexChanged, which already loads and binds the first
        /// category. The lines after it then replace that DataSet with a fresh one loaded the same
        /// way.
        /// </summary>
        internal void RebuildInterface()
        {
            // Clearing the old tables before reading categories leaves an empty DataSet if no
            // category is found.
            if (CategoryItemsDS != null) { CategoryItemsDS.Tables.Clear(); }
            cboCategories.Items.Clear();

            XmlNodeList CategoryNodeList = SelectCategoryNodes("Global");
            foreach (XmlNode cat_node in CategoryNodeList)
            {
                string categoryName = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(cat_node, "name");
                cboCategories.Items.Add(categoryName);
            }

            // With no categories, the combo box stays empty and the grids are not rebuilt.
            if (cboCategories.Items.Count <= 0) { return; }

            cboCategories.SelectedIndex = 0;

            CategoryItemsDS = new DataSet("CategoryItemsDS");

            LoadCategoryItems("Global");
            LoadCategoryItems("Project");
            LoadCategoryItems("Dgn");
            BuildDataGrid("Global");
            BuildDataGrid("Project");
            BuildDataGrid("Dgn");

            UpdateCategoryItemCount();
        }

        /// <summary>
        /// Returns the SettingsGroup nodes of the named category in the global document. It returns
        /// null if the query throws, for example when category_name contains a single quote that
        /// ends the XPath literal early.
        /// </summary>
        private XmlNodeList SelectSettingsGroupNodes(string category_name)
        {
            XmlNodeList SettingsGroupsNodeList = null;

            try
            {
                string SettingsGroupsPath = @"/LandscapeGlobalDocument/Categories/Category[@name='" + category_name + "']/SettingsGroups/SettingsGroup";
                SettingsGroupsNodeList = this.App.GlobalDocument.SelectNodes(SettingsGroupsPath);
            }
            catch { }

            return SettingsGroupsNodeList;
        }

        /// <summary>
        /// Same lookup narrowed to one SettingsGroup by name; SelectSingleNode gives null when
        /// nothing matches, and a thrown query also ends as null.
        /// </summary>
        private XmlNode SelectSettingsGroupNode(string category_name, string settings_group_name)
        {
            XmlNode SettingsGroupNode = null;

            try
            {
                string SettingsGroupPath = @"/LandscapeGlobalDocument/Categories/Category[@name='"
                    + category_name + "']/SettingsGroups/SettingsGroup[@name='"
                    + settings_group_name + "']";

                SettingsGroupNode = this.App.GlobalDocument.SelectSingleNode(SettingsGroupPath);
            }
            catch { }

            return SettingsGroupNode;
        }

        //----------
        private XmlNode SelectCategoriesNode(string root_name)
        {
            XmlNode CategoriesNode = null;

            try
            {
                if (root_name.CompareTo("Global") == 0)
                {
                    CategoriesNode = this.App.GlobalDocument.SelectSingleNode("/LandscapeGlobalDocument/Categories");
                }
                if (root_name.CompareTo("Project") == 0)
                {
                    CategoriesNode = this.App.ProjectDocument.SelectSingleNode("/LandscapeProjectDocument/Categories");
                }
                if (root_name.CompareTo("Dgn") == 0)
                {
                    CategoriesNode = this.App.DgnDocument.SelectSingleNode("/LandscapeDgnDocument/Categories");
                }
            }
            catch { }
            return CategoriesNode;
        }

        /// <summary>
        /// SelectNodes returns an empty list rather than null when nothing matches, so null here
        /// means an unknown root_name or a thrown exception. RebuildInterface iterates the "Global"
        /// result directly.
        /// </summary>
        private XmlNodeList SelectCategoryNodes(string root_name)
        {
            XmlNodeList CategoryNodeList = null;

            try
            {
                if (root_name.CompareTo("Global") == 0)
                {
                    CategoryNodeList = this.App.GlobalDocument.SelectNodes("/LandscapeGlobalDocument/Categories/Category");
                }
                if (root_name.CompareTo("Project") == 0)
                {
                    CategoryNodeList = this.App.ProjectDocument.SelectNodes("/LandscapeProjectDocument/Categories/Category");
                }
                if (root_name.CompareTo("Dgn") == 0)
                {
                    CategoryNodeList = this.App.DgnDocument.SelectNodes("/LandscapeDgnDocument/Categories/Category");
                }
            }
            catch { }
            return CategoryNodeList;
        }

        /// <summary>
        /// Finds a category element by its name attribute in the chosen document.
        /// </summary>
        private XmlNode SelectCategoryNode(string category_name, string root_name)
        {
            string category_path;
            XmlNode CategoryNode = null;

            try
            {
                if (root_name.CompareTo("Global") == 0)
                {
                    category_path = "/LandscapeGlobalDocument/Categories/Category[@name='" + category_name + "']";
                    CategoryNode = this.App.GlobalDocument.SelectSingleNode(category_path);
                }
                if (root_name.CompareTo("Project") == 0)
                {
                    category_path = "/LandscapeProjectDocument/Categories/Category[@name='" + category_name + "']";
                    CategoryNode = this.App.ProjectDocument.SelectSingleNode(category_path);
                }
                if (root_name.CompareTo("Dgn") == 0)
                {
                    category_path = "/LandscapeDgnDocument/Categories/Category[@name='" + category_name + "']";
                    CategoryNode = this.App.DgnDocument.SelectSingleNode(category_path);
                }
            }
            catch { }
            return CategoryNode;
        }

        /// <summary>
        /// Returns a category's Items container; SaveLandscapeProjectDocument clears and refills
        /// it.
        /// </summary>
        private XmlNode SelectItemsNode(string category_name, string root_name)
        {
            string root_path;
            XmlNode ItemsNode = null;

            try
            {
                if (root_name.CompareTo("Global") == 0)
                {
                    root_path = "/LandscapeGlobalDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Items";
                    ItemsNode = this.App.GlobalDocument.SelectSingleNode(root_path);
                }
                if (root_name.CompareTo("Project") == 0)
                {
                    root_path = "/LandscapeProjectDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Items";
                    ItemsNode = this.App.ProjectDocument.SelectSingleNode(root_path);
                }
                if (root_name.CompareTo("Dgn") == 0)
                {
                    root_path = "/LandscapeDgnDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Items";
                    ItemsNode = this.App.DgnDocument.SelectSingleNode(root_path);
                }
            }
            catch { }
            return ItemsNode;
        }

        /// <summary>
        /// Returns the Item children of a category in the chosen document; LoadCategoryItems turns
        /// each one into a row.
        /// </summary>
        private XmlNodeList SelectItemNodes(string category_name, string root_name)
        {
            string root_path;
            XmlNodeList ItemNodeList = null;

            try
            {
                if (root_name.CompareTo("Global") == 0)
                {
                    root_path = "/LandscapeGlobalDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Items/Item";
                    ItemNodeList = this.App.GlobalDocument.SelectNodes(root_path);
                }
                if (root_name.CompareTo("Project") == 0)
                {
                    root_path = "/LandscapeProjectDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Items/Item";
                    ItemNodeList = this.App.ProjectDocument.SelectNodes(root_path);
                }
                if (root_name.CompareTo("Dgn") == 0)
                {
                    root_path = "/LandscapeDgnDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Items/Item";
                    ItemNodeList = this.App.DgnDocument.SelectNodes(root_path);
                }
            }
            catch { }
            return ItemNodeList;
        }

        /// <summary>
        /// The leading // matches Categories at any depth, so items from every category are
        /// returned together.
        /// </summary>
        private XmlNodeList SelectAllItemNodes(string root_name)
        {
            XmlNodeList ItemNodeList = null;

            try
            {
                if (root_name.CompareTo("Global") == 0)
                {
                    ItemNodeList = this.App.GlobalDocument.SelectNodes("//Categories/Category/Items/Item");
                }
                if (root_name.CompareTo("Project") == 0)
                {
                    ItemNodeList = this.App.ProjectDocument.SelectNodes("//Categories/Category/Items/Item");
                }
                if (root_name.CompareTo("Dgn") == 0)
                {
                    ItemNodeList = this.App.DgnDocument.SelectNodes("//Categories/Category/Items/Item");
                }
            }
            catch { }
            return ItemNodeList;
        }

        /// <summary>
        /// Returns a category's Fields container in the chosen document.
        /// </summary>
        private XmlNode SelectFieldsNode(string category_name, string root_name)
        {
            string root_path;
            XmlNode FieldsNode = null;

            try
            {
                if (root_name.CompareTo("Global") == 0)
                {
                    root_path = "/LandscapeGlobalDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Fields";
                    FieldsNode = this.App.GlobalDocument.SelectSingleNode(root_path);
                }
                if (root_name.CompareTo("Project") == 0)
                {
                    root_path = "/LandscapeProjectDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Fields";
                    FieldsNode = this.App.ProjectDocument.SelectSingleNode(root_path);
                }
                if (root_name.CompareTo("Dgn") == 0)
                {
                    root_path = "/LandscapeDgnDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Fields";
                    FieldsNode = this.App.DgnDocument.SelectSingleNode(root_path);
                }
            }
            catch { }
            return FieldsNode;
        }

        /// <summary>
        /// Returns the Field definitions of a category; the callers in this form pass "Global", so
        /// definitions are read only from the global document.
        /// </summary>
        private XmlNodeList SelectFieldNodes(string category_name, string root_name)
        {
            string root_path;
            XmlNodeList FieldNodeList = null;

            try
            {
                if (root_name.CompareTo("Global") == 0)
                {
                    root_path = "/LandscapeGlobalDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Fields/Field";
                    FieldNodeList = this.App.GlobalDocument.SelectNodes(root_path);
                }
                if (root_name.CompareTo("Project") == 0)
                {
                    root_path = "/LandscapeProjectDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Fields/Field";
                    FieldNodeList = this.App.ProjectDocument.SelectNodes(root_path);
                }
                if (root_name.CompareTo("Dgn") == 0)
                {
                    root_path = "/LandscapeDgnDocument/Categories/Category[@name='" + category_name + "']";
                    root_path += "/Fields/Field";
                    FieldNodeList = this.App.DgnDocument.SelectNodes(root_path);
                }
            }
            catch { }
            return FieldNodeList;
        }

        /// <summary>
        /// The path is relative to the given Item, so only that item's own Field values are
        /// returned.
        /// </summary>
        private XmlNodeList SelectItemFieldNodes(XmlNode item_node)
        {
            XmlNodeList FieldNodeList = null;
            try { FieldNodeList = item_node.SelectNodes("./Fields/Field"); }
            catch { }
            return FieldNodeList;
        }

        /// <summary>
        /// Deletes the selected project rows, or the current row when none is selected. Indices are
        /// gathered in ascending order, skipping rows already marked Deleted, then deleted from the
        /// highest down, because a deleted row drops out of the view and would shift every later
        /// index. Deletion is allowed on the view only during this method. The rows stay in the
        /// table as Deleted until SaveLandscapeProjectDocument accepts the changes.
        /// </summary>
        private void DeleteRows()
        {
            int r = 0;
            System.Data.DataView vu = (System.Data.DataView)dgProjectItems.DataSource;
            System.Collections.ArrayList list = new System.Collections.ArrayList();
            foreach (System.Data.DataRow dr in vu.Table.Rows)
            {
                if (dr.RowState == System.Data.DataRowState.Deleted) { continue; } //-- skip deleted rows
                if (dgProjectItems.IsSelected(r))
                {
                    list.Add(r);
                }
                r++;
            }
            vu.AllowDelete = true;

            if (list.Count > 0)
            {
                for (r = (list.Count - 1); r >= 0; r--)
                {
                    vu[(int)list[r]].Delete();
                }
            }
            else
            {
                int y_index = dgProjectItems.CurrentRowIndex;
                vu[y_index].Delete();
            }
            vu.AllowDelete = false;
        }

        /// <summary>
        /// Appends clipboard rows to the project table, one row per line of tab-separated values as
        /// written by CopyRows. bEditItem decides whether an item already in the project opens its
        /// edit dialog; a newly added item always opens it. Processing stops at the first line with
        /// the wrong number of values or an existing ref_id.
        /// </summary>
        private void PasteRows(bool bEditItem)
        {
            char[] seps = { '\n', '\r' };
            System.Windows.Forms.IDataObject d = System.Windows.Forms.Clipboard.GetDataObject();
            string val = d.GetData(System.Windows.Forms.DataFormats.Text).ToString();
            // Splitting on both '\n' and '\r' turns "\r\n" into an empty piece, which the check
            // below skips.
            string[] pChildren = val.Split(seps);
            foreach (string line in pChildren)
            {
                if (line.Length == 0) { continue; }
                string[] data = line.Split('\t');
                int numCols = data.Length;

                System.Data.DataTable dt = CategoryItemsDS.Tables["ProjectCategoryItems"];

                // The value count must equal the table's column count. With 6 fixed columns and 3
                // category fields, a line of 9 values passes (9/9 = 1), while 8 values shows the
                // message and ends the paste.
                if (((double)numCols / dt.Columns.Count) != 1) { System.Windows.Forms.MessageBox.Show("invalid column count"); return; }

                string sItemID = data[0];

                bool bItemExists = false;
                foreach (System.Data.DataRow dr in dt.Rows)
                {
                    // Duplicates are found by comparing the first value, the ref_id, with each
                    // existing row's ref_id.
                    if (data[0].CompareTo(dr["ref_id"].ToString()) == 0)
                    {
                        bItemExists = true;
                        System.Windows.Forms.MessageBox.Show("Item already exists in project.", "Item Already Exists");
                        if (bEditItem) { App.MainForm.ModalItemSettings.ShowProjectItemEdit(data[0]); }
                        return;
                    }
                }

                if (!bItemExists)
                {
                    System.Data.DataView newView = new System.Data.DataView(dt);
                    System.Data.DataRowView currentrow = newView.AddNew();
                    string sType;
                    if (data[0].Length == 0) { currentrow[0] = ""; } else { currentrow[0] = data[0]; }
                    for (int i = 1; i < numCols; i++)
                    {
                        sType = newView.Table.Columns[i].DataType.Name.ToString();
                        // Values are assigned by column type: an empty Boolean becomes "FALSE" and
                        // an empty Int32 becomes 0, so blank cells do not fail conversion. Other
                        // non-empty text is converted by the DataRow on assignment.
                        if (sType.CompareTo("Boolean") == 0)
                        {
                            if (data[i].Length == 0) { currentrow[i] = "FALSE"; } else { currentrow[i] = data[i]; }
                        }
                        if (sType.CompareTo("Int32") == 0)
                        {
                            if (data[i].Length == 0) { currentrow[i] = 0; } else { currentrow[i] = data[i]; }
                        }
                        if (sType.CompareTo("String") == 0)
                        {
                            currentrow[i] = data[i];
                        }
                    }
                    try
                    {
                        string ss = (string)currentrow[5];
                        currentrow[1] = ss;
                    }
                    catch { }

                    currentrow.EndEdit();
                    // Each new row is saved to the project file at once, then highlighted in the
                    // project grid before its edit dialog opens.
                    SaveLandscapeProjectDocument();
                    SelectDataGridRow(dgProjectItems, sItemID);
                    try
                    {
                        App.MainForm.ModalItemSettings.ShowProjectItemEdit(data[0]);
                    }
                    catch { }
                }
            }
        }

        /// <summary>
        /// Walks the grid's view in display order, selecting and making current each row whose
        /// ref_id (column 0) equals item_id and unselecting all others. If none matches, the
        /// current row is left unchanged and nothing stays selected.
        /// </summary>
        private void SelectDataGridRow(System.Windows.Forms.DataGrid dg, string item_id)
        {
            int r = 0;
            System.Data.DataView vu = (System.Data.DataView)dg.DataSource;
            string ref_id;
            foreach (System.Data.DataRowView dr in vu)
            {
                if (dr.Row.RowState == System.Data.DataRowState.Deleted) { continue; } //-- skip deleted rows
                ref_id = (string)dr[0];
                if (ref_id == item_id)
                {
                    dg.CurrentRowIndex = r;
                    dg.Select(r);
                }
                else
                {
                    dg.UnSelect(r);
                }
                r++;
            }
        }

        /// <summary>
        /// Copies the selected global rows to the clipboard as text, with cells separated by tabs
        /// and rows by '\n', in table column order, e.g. "12\t0012\t\tGroup\tName\tFalse\t...".
        /// Cells are read through the grid, so hidden columns such as ref_id are included. With
        /// nothing selected, the clipboard gets an empty string, which PasteRows ignores.
        /// </summary>
        private void CopyRows()
        {
            int r = 0;
            int c;
            bool Header = false;
            string strTmp = "";
            System.Data.DataView vu = (System.Data.DataView)dgGlobalItems.DataSource;
            foreach (System.Data.DataRow dr in vu.Table.Rows)
            {
                if (dr.RowState == System.Data.DataRowState.Deleted) { continue; } //-- skip deleted rows
                if (dgGlobalItems.IsSelected(r))
                {
                    //---add a new line before every selected row after the first
                    if (Header) strTmp += '\n';
                    else Header = true;
                    for (c = 0; c < vu.Table.Columns.Count; c++)
                    {
                        //---add the item
                        strTmp += dgGlobalItems[r, c].ToString();
                        //---add a tab if we are not the last column in the row
                        if (c + 1 < vu.Table.Columns.Count)
                            strTmp += '\t';
                    }
                }
                r++;
            }
            System.Windows.Forms.Clipboard.SetDataObject(strTmp);
        }

        /// <summary>
        /// Replaces CategoryItemsDS with fresh tables for the chosen category and rebinds all three
        /// grids. Project rows are not saved here; the add and remove actions save as soon as they
        /// change the table.
        /// </summary>
        private void cboCategories_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            this.SelectedCategory = cboCategories.SelectedIndex;
            CategoryItemsDS = new DataSet("CategoryItemsDS");
            LoadCategoryItems("Global");
            LoadCategoryItems("Project");
            LoadCategoryItems("Dgn");
            BuildDataGrid("Global");
            BuildDataGrid("Project");
            BuildDataGrid("Dgn");
            UpdateCategoryItemCount();
        }

        /// <summary>
        /// Opens the read-only view of the current global row, found by its position in the grid's
        /// DataView.
        /// </summary>
        private void btnInfo_Click(object sender, System.EventArgs e)
        {
            int y_index = dgGlobalItems.CurrentRowIndex;
            System.Data.DataView dv = (System.Data.DataView)dgGlobalItems.DataSource;
            if (dv != null)
            {
                string ref_id = dv[y_index]["ref_id"].ToString();
                App.MainForm.ModalItemSettings.ShowGlobalItemView(ref_id);
            }
        }

        /// <summary>
        /// Design-file items are identified by unique_id rather than ref_id when their details are
        /// shown.
        /// </summary>
        private void btnDgnItemInfo_Click(object sender, System.EventArgs e)
        {
            int y_index = dgDgnItems.CurrentRowIndex;
            System.Data.DataView dv = (System.Data.DataView)dgDgnItems.DataSource;
            if (dv != null)
            {
                string unique_id = dv[y_index]["unique_id"].ToString();
                App.MainForm.ModalItemSettings.ShowDgnItemView(unique_id);
            }
        }

        /// <summary>
        /// Any failure, such as having no current row, is swallowed, so the button then does
        /// nothing.
        /// </summary>
        private void btnSettings_Click(object sender, System.EventArgs e)
        {
            try
            {
                int y_index = dgProjectItems.CurrentRowIndex;
                System.Data.DataView dv = (System.Data.DataView)dgProjectItems.DataSource;
                if (dv != null)
                {
                    string ref_id = dv[y_index]["ref_id"].ToString();
                    App.MainForm.ModalItemSettings.ShowProjectItemEdit(ref_id);
                }
            }
            catch
            {
            }

        }
        //---
        private void btnAdd_Click(object sender, System.EventArgs e)
        {
            // The selected global rows travel through the clipboard into the project table. The
            // switch to index 2 shows the Project page before the edit dialog opens.
            CopyRows();
            tabControl.SelectedIndex = 2;
            PasteRows(true);
            UpdateCategoryItemCount();
        }

        private void btnRemove_Click(object sender, System.EventArgs e)
        {
            // Deleting only marks the rows; the save call below accepts the change and rewrites
            // the Items list without them. The count drops at once because the DataView hides
            // deleted rows.
            DeleteRows();
            UpdateCategoryItemCount();
            SaveLandscapeProjectDocument();
        }

        /// <summary>
        /// Adds a design-file item to the project by selecting the global row with the same ref_id
        /// and reusing btnAdd_Click. If the global grid has no such row, nothing is selected and
        /// nothing is pasted.
        /// </summary>
        private void btnDgnAdd_Click(object sender, System.EventArgs e)
        {
            try
            {
                int y_index = dgDgnItems.CurrentRowIndex;
                System.Data.DataView dv = (System.Data.DataView)dgDgnItems.DataSource;
                if (dv != null)
                {
                    string ref_id = dv[y_index]["ref_id"].ToString();
                    SelectDataGridRow(dgGlobalItems, ref_id);
                    btnAdd_Click(null, null);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Shows how many rows the project grid's view holds; rows marked Deleted are not counted,
        /// and any failure shows 0.
        /// </summary>
        private void UpdateCategoryItemCount()
        {
            try
            {
                System.Data.DataView dv = (System.Data.DataView)dgProjectItems.DataSource;
                if (dv != null)
                {
                    statusBarPanelCount.Text = dv.Count.ToString();
                }
                else
                {
                    statusBarPanelCount.Text = "0";
                }
            }
            catch
            {
                statusBarPanelCount.Text = "0";
            }
        }

        /// <summary>
        /// Placing a global item first adds it to the project without opening its edit dialog. If
        /// the item is already there, PasteRows only reports it and placing continues. It then
        /// builds a CurrentItemSettingsForm from the global Item with the same ref_id and shows it
        /// through App.MainForm. The row index is read before the copy and paste, so it still
        /// points at the row the user chose.
        /// </summary>
        private void btnPlaceGlobalItem_Click(object sender, System.EventArgs e)
        {
            try
            {
                int y_index = dgGlobalItems.CurrentRowIndex;
                /* add the selected item to the project items so that the cell selections will display correctly */
                CopyRows();
                tabControl.SelectedIndex = 2;
                PasteRows(false);
                UpdateCategoryItemCount();

                System.Data.DataView dv = (System.Data.DataView)dgGlobalItems.DataSource;
                if (dv != null)
                {
                    string ref_id = dv[y_index]["ref_id"].ToString();

                    ItemSettingsForm FrmItem = new ItemSettingsForm(this.App);
                    // The // lookup searches every category and takes the first Item whose ref_id
                    // matches.
                    XmlNode ItemNode = App.GlobalDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + ref_id + "']");

                    this.App.MainForm.CurrentItemSettings = new CurrentItemSettingsForm(this.App);
                    this.App.MainForm.CurrentItemSettings.BuildItemEdit(ItemNode);
                    this.App.MainForm.ShowCurrentItemSettings();
                }
            }
            catch
            {
            }
        }

        private void btnPlaceProjectItem_Click(object sender, System.EventArgs e)
        {
            try
            {
                int y_index = dgProjectItems.CurrentRowIndex;
                System.Data.DataView dv = (System.Data.DataView)dgProjectItems.DataSource;
                if (dv != null)
                {
                    string ref_id = dv[y_index]["ref_id"].ToString();
                    // The item's settings group and name must pass App.ValidateSettingsName;
                    // otherwise the edit dialog opens and nothing is placed.
                    bool IsValid = App.ValidateSettingsName(ref_id);
                    if (!IsValid)
                    {
                        System.Windows.Forms.MessageBox.Show("Invalid settings group or name.", "Invalid Settings Group/Name");
                        this.App.MainForm.ModalItemSettings.ShowProjectItemEdit(ref_id);
                        return;
                    }

                    XmlNode ItemNode = App.ProjectDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + ref_id + "']");

                    this.App.MainForm.CurrentItemSettings = new CurrentItemSettingsForm(this.App);
                    this.App.MainForm.CurrentItemSettings.BuildItemEdit(ItemNode);
                    this.App.MainForm.ShowCurrentItemSettings();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// "Place New" for a design-file row builds its settings from the project document's Item
        /// with that ref_id, not from the design-file XML.
        /// </summary>
        private void btnDgnPlaceItem_Click(object sender, System.EventArgs e)
        {
            try
            {
                int y_index = dgDgnItems.CurrentRowIndex;
                System.Data.DataView dv = (System.Data.DataView)dgDgnItems.DataSource;
                if (dv != null)
                {
                    string ref_id = dv[y_index]["ref_id"].ToString();
                    ItemSettingsForm FrmItem = new ItemSettingsForm(this.App);
                    XmlNode ItemNode = App.ProjectDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + ref_id + "']");

                    this.App.MainForm.CurrentItemSettings = new CurrentItemSettingsForm(this.App);
                    this.App.MainForm.CurrentItemSettings.BuildItemEdit(ItemNode);
                    this.App.MainForm.ShowCurrentItemSettings();
                }
            }
            catch
            {
            }
        }

        private void btnDgnRefresh_Click(object sender, System.EventArgs e)
        {
            RefreshCurrentDgnItems();
        }

        /// <summary>
        /// Asks the host for the items currently in the design file and rebuilds the form around
        /// the answer. The global document is copied by reparsing its OuterXml, so emptying Items
        /// and Fields below leaves App.GlobalDocument untouched. The reply must be well-formed XML,
        /// and it replaces App.DgnDocument entirely.
        /// </summary>
        internal void RefreshCurrentDgnItems()
        {
            //--- get a global document with just the framework data
            XmlDocument pDoc = new XmlDocument();
            pDoc.LoadXml(this.App.GlobalDocument.OuterXml);

            //--- remove the items so we can add the dgn items back
            XmlNodeList pNodeList = pDoc.SelectNodes("/LandscapeGlobalDocument/Categories/Category/Items/Item");
            foreach (XmlNode pNode in pNodeList)
            {
                // Setting InnerXml to "" removes an Item's children but keeps the element and its
                // attributes.
                pNode.InnerXml = "";
            }

            //--- remove the fields since we already have those a project
            XmlNodeList pFieldNodeList = pDoc.SelectNodes("/LandscapeGlobalDocument/Categories/Category/Fields/Field");
            foreach (XmlNode pFieldNode in pFieldNodeList)
            {
                pFieldNode.InnerXml = "";
            }

            //--- send document to vba to get items and add to document
            string strMessage = "GetCurrentDgnItems:" + pDoc.OuterXml;
            string strReplyMessage = this.App.SendMessage(strMessage);
            this.App.DgnDocument = new XmlDocument();
            this.App.DgnDocument.LoadXml(strReplyMessage);

            //--- now update the form
            int index = this.cboCategories.SelectedIndex;
            RebuildInterface();
            // RebuildInterface resets the combo to index 0; restoring the saved index raises
            // SelectedIndexChanged when it differs, which reloads the category the user was
            // viewing.
            this.cboCategories.SelectedIndex = index;
        }

        private void dgGlobalItems_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            DataGridPaint(this.dgGlobalItems);
        }

        private void dgDgnItems_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            DataGridPaint(this.dgDgnItems);
        }

        private void dgProjectItems_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            DataGridPaint(this.dgProjectItems);
        }

        /// <summary>
        /// Keeps the current row selected after each paint, so it counts as selected for CopyRows
        /// and DeleteRows, which read IsSelected. Grids without a DataSource or with no rows are
        /// left alone.
        /// </summary>
        private void DataGridPaint(System.Windows.Forms.DataGrid dg)
        {
            if (dg == null) { return; }

            if (dg.DataSource == null || ((System.Data.DataView)dg.DataSource).Count <= 0) { return; }

            System.Windows.Forms.DataGridCell cell = dg.CurrentCell;
            if (cell.RowNumber >= 0)
            {
                if (!dg.IsSelected(dg.CurrentCell.RowNumber))
                {
                    dg.Select(dg.CurrentCell.RowNumber);
                }
            }
        }

        /// <summary>
        /// Opens the current settings form with the project definition of the current design-file
        /// item, overwritten by the values stored in the design file. The Item is cloned first so
        /// the project document stays unchanged. From column 5 on, each column's value replaces the
        /// value attribute of the Field with the same name; columns with no such Field, like
        /// unique_id, are skipped by the null check.
        /// </summary>
        private void btnDgnMatchItem_Click(object sender, System.EventArgs e)
        {
            try
            {
                int y_index = dgDgnItems.CurrentRowIndex;
                System.Data.DataView dv = (System.Data.DataView)dgDgnItems.DataSource;
                if (dv != null)
                {
                    string ref_id = dv[y_index]["ref_id"].ToString();
                    ItemSettingsForm FrmItem = new ItemSettingsForm(this.App);
                    XmlNode ItemNode = App.ProjectDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + ref_id + "']");
                    XmlNode TmpItemNode = ItemNode.Clone();

                    int column_count = dv.Table.Columns.Count;
                    for (int i = 5; i < column_count; i++)
                    {
                        string xpath = "//Field[@name='" + dv.Table.Columns[i].ColumnName + "']";
                        XmlNode FieldNode = TmpItemNode.SelectSingleNode(xpath);

                        if (FieldNode != null)
                        {
                            BRIVABEX.Helpers.XmlHelper.SetAttributeValue(TmpItemNode, xpath, "value", dv[y_index][i].ToString());
                        }
                    }

                    this.App.MainForm.CurrentItemSettings = new CurrentItemSettingsForm(this.App);
                    this.App.MainForm.CurrentItemSettings.BuildItemEdit(TmpItemNode);
                    this.App.MainForm.ShowCurrentItemSettings();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Writes a report of the design file's items to the temp folder and opens it. The
        /// design-file items are refreshed first, so the report uses the host's latest reply. The
        /// XML carries an xml-stylesheet instruction naming LandscapeReport_DGNItems.xsl by
        /// relative path, and the stylesheet is written beside it under that name.
        /// </summary>
        private void btnGenerateReport_Click(object sender, System.EventArgs e)
        {
            RefreshCurrentDgnItems();
            this.App.InitializeTempFolder();
            string temp_path = this.App.TempFolderPath + "LandscapeReport_DGNItems.xml";
            string sheet_path = this.App.TempFolderPath + "LandscapeReport_DGNItems.xsl";

            //--- schema
            XmlProcessingInstruction PI = null;
            XmlDocument pDoc = new XmlDocument();
            pDoc.LoadXml("<LandscapeReportDocument></LandscapeReportDocument>");
            PI = pDoc.CreateProcessingInstruction("xml-stylesheet", "type=\"text/xsl\" href=\"LandscapeReport_DGNItems.xsl\"");
            // Inserted before the first child, the root element, so the instruction comes before
            // it as xml-stylesheet requires.
            pDoc.InsertBefore(PI, pDoc.ChildNodes[0]);

            XmlNode ReportNode = pDoc.SelectSingleNode("/LandscapeReportDocument");
            ReportNode.InnerXml = this.App.DgnDocument.SelectSingleNode("/LandscapeDgnDocument").InnerXml;

            //-- fields
            XmlNodeList CatNodeList = null;
            try { CatNodeList = pDoc.SelectNodes("/LandscapeReportDocument/Categories/Category"); }
            catch { }
            ArrayList CatNodes = new ArrayList();
            // The categories are copied into an ArrayList first because the loop removes some of
            // them from the document, which would disturb a live XmlNodeList during enumeration.
            foreach (XmlNode CatNode in CatNodeList) { CatNodes.Add(CatNode); }
            foreach (XmlNode CatNode in CatNodes)
            {
                string category_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(CatNode, "name");
                string xpath = "/LandscapeGlobalDocument/Categories/Category[@name='" + category_name + "']/Fields";
                XmlNode FieldsNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(CatNode, "Fields", false);
                // Categories that have items get the global Field definitions copied in; empty
                // categories are removed from the report.
                if (CatNode.SelectSingleNode("Items").HasChildNodes)
                {
                    FieldsNode.InnerXml = this.App.GlobalDocument.SelectSingleNode(xpath).InnerXml;
                }
                else
                {
                    CatNode.ParentNode.RemoveChild(CatNode);
                }
            }
            pDoc.Save(temp_path);

            //--- write to temp file
            string pEmbeddedStream = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource("Peltelin.Landscape.Embedded.XSL.LandscapeReport_DGNItems.xsl");
            XmlDocument sDoc = new XmlDocument();

            sDoc.LoadXml(pEmbeddedStream);
            sDoc.Save(sheet_path);

            //--- open the report
            string message;
            try
            {
                // The external program starts only if the report file exists; a launch failure
                // shows a message naming the file.
                if (System.IO.File.Exists(temp_path))
                {
                    BRIVABEX.Helpers.AssemblyHelper.RunProgram(temp_path, "", false);
                }
                else
                {
                    return;
                }
            }
            catch
            {
                message = "Unable to launch external program to view report file " + temp_path;
                System.Windows.Forms.MessageBox.Show(message);
            }
        }

        /// <summary>
        /// Double-clicking a row runs the same action as that tab's Place button.
        /// </summary>
        private void dgGlobalItems_DoubleClick(object sender, System.EventArgs e)
        {
            btnPlaceGlobalItem_Click(null, null);
        }

        private void dgDgnItems_DoubleClick(object sender, System.EventArgs e)
        {
            btnDgnPlaceItem_Click(null, null);
        }

        private void dgProjectItems_DoubleClick(object sender, System.EventArgs e)
        {
            btnPlaceProjectItem_Click(null, null);
        }

    }
}

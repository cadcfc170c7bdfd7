/*
 * Keeps a tool window that turns menu XML files into tabs, each holding one tree-view control.
 * LoadTreeView clears the old tabs and then reads the semicolon-separated menu names, root
 * directories and search subfolders. For each menu name it looks for the XML file, and
 * AppendTreeViewMenu loads it into a TreeViewControl docked in panMain. That control is stored in
 * the Tag of a new tab, and this Tag is the only link between a tab and its control. When the tab
 * changes, every control is hidden and only the selected tab's control is shown. Closing the
 * window normally hides it rather than disposing it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Collections;
using BRIVABEX.Helpers;

namespace APP.Bradelio.TreeViews
{
    internal class TreeViewForm : Form
    {
        internal string TreeViewName;
        /// <summary>
        /// A semicolon-separated list of subfolders under each root's UI.Menus folder, searched in
        /// order.
        /// </summary>
        internal string TreeViewSearch;
        /// <summary>
        /// A semicolon-separated list of menu file names without ".xml"; a leading "|" is stripped
        /// and turned into the begin_group flag.
        /// </summary>
        internal string TreeViewItems;
        internal string TreeViewActive;
        /// <summary>
        /// Checked once at the end of LoadTreeView; the form is shown there only when autohide is
        /// off.
        /// </summary>
        internal bool TreeViewVisible;
        /// <summary>
        /// LoadTreeView passes this to SetAnchoredLocation as a TopLeft anchor offset.
        /// </summary>
        internal System.Drawing.Point TreeViewLocation = new System.Drawing.Point(0, 0);
        internal System.Drawing.Size TreeViewSize = new System.Drawing.Size(0, 0);

        /// <summary>
        /// Rebuilt by each LoadTreeView call, with one cleaned path for each menu file that
        /// produced a tab, in tab order.
        /// </summary>
        internal ArrayList FoundFilePaths;

        private Application App;

        /// <summary>
        /// While true, FormClosing lets the close go through instead of hiding;
        /// StartTreeViewCommand sets it to false.
        /// </summary>
        private bool IssuedCommand;
        private ArrayList TreeViewControls;
        private bool SuspendUpdateCurrentTab;

        internal TreeViewForm(Application app)
        {
            this.App = app;

            InitializeComponent();
            this.FoundFilePaths = new ArrayList();
        }

        /// <summary>
        /// Escape goes through Close, so FormClosing decides whether the window is only hidden.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message m, Keys keyData)
        {
            if (keyData == Keys.Escape)
            {
                this.Close();
                return true;
            }
            return base.ProcessCmdKey(ref m, keyData);
        }
        #region Event Handlers
        /// <summary>
        /// The close is turned into a hide, which keeps the tabs and loaded controls for the next
        /// Show. It is skipped when a command was issued or the application is exiting.
        /// </summary>
        private void TreeViewForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (this.IssuedCommand) return;
            if (this.App.ExitingApplication) return;

            this.Hide();
            e.Cancel = true;

            if (this.App.UseAutohide == true)
                this.App.SendMessage("StartDefaultCommand");
        }
        #endregion

        #region Internal Functions
        private void TreeViewTabs_SelectedTabChanging(object sender, DevComponents.DotNetBar.TabStripTabChangingEventArgs e)
        {
            this.HideAll();
        }

        /// <summary>
        /// The flag is raised while the control is made visible, so UpdateCurrentTab is not run at
        /// that point; it runs once after visibility has settled.
        /// </summary>
        private void TreeViewTabs_SelectedTabChanged(object sender, DevComponents.DotNetBar.TabStripTabChangedEventArgs e)
        {
            TreeViewControl tvc = GetCurrentTreeViewControl();
            if (tvc == null) return;

            this.SuspendUpdateCurrentTab = true;
            tvc.Visible = true;
            this.SuspendUpdateCurrentTab = false;

            this.UpdateCurrentTab();

            tvc.Focus();
        }

        internal void SetStatus(string message)
        {
            this.TreeViewStatus.Text = message;
        }

        /// <summary>
        /// Wraps only past the ends. With 3 tabs, index 2 + 1 gives 3 and becomes 0, and index 0 -
        /// 1 gives -1 and becomes 2. Index 0 + 5 also becomes 0. Any exception is swallowed.
        /// </summary>
        internal void TabNavigate(int delta)
        {
            try
            {
                if (this.TreeViewTabs.Tabs.Count <= 0) return;
                int new_index = this.TreeViewTabs.SelectedTabIndex + delta;
                if (new_index >= this.TreeViewTabs.Tabs.Count) new_index = 0;
                if (new_index < 0) new_index = this.TreeViewTabs.Tabs.Count - 1;
                this.TreeViewTabs.SelectedTabIndex = new_index;
            }
            catch { }
        }

        /// <summary>
        /// Tabs whose Tag is not a TreeViewControl are skipped.
        /// </summary>
        private void HideAll()
        {
            foreach (DevComponents.DotNetBar.TabItem tabItem in this.TreeViewTabs.Tabs)
            {
                TreeViewControl tvc = tabItem.Tag as TreeViewControl;
                if (tvc != null) tvc.Hide();
            }
        }

        /// <summary>
        /// Returns null when no tab is selected or when the selected tab's Tag is not a
        /// TreeViewControl.
        /// </summary>
        private TreeViewControl GetCurrentTreeViewControl()
        {
            if (this.TreeViewTabs.SelectedTab == null) return null;
            TreeViewControl tvc = this.TreeViewTabs.SelectedTab.Tag as TreeViewControl;
            if (tvc == null) return null;
            return tvc;
        }

        private void UpdateCurrentTab()
        {
            if (this.SuspendUpdateCurrentTab) return;
        }

        /// <summary>
        /// Always returns an empty string.
        /// </summary>
        internal string StartTreeViewCommand()
        {
            this.IssuedCommand = false;
            this.Show();
            return "";
        }

        /// <summary>
        /// Returns false when no menu produced a tab. Placement failures are ignored, so loading
        /// still goes on.
        /// </summary>
        internal bool LoadTreeView()
        {
            //note: some commands are executed only if AutoHide == false

            //set application as parent window...
            try
            {
                App.SendMessage("SetAppWindowOwned:" + this.Handle.ToString());
                this.App.SendMessage("AddPinnedWindow:" + this.Handle.ToString() + ",TopLeft");
                this.Size = TreeViewSize;
                this.App.SetAnchoredLocation(this, "TopLeft", TreeViewLocation.X, TreeViewLocation.Y);
            }
            catch { }

            // Tabs, panel controls and path lists are reset so that a repeated load does not stack
            // duplicates.
            this.TreeViewTabs.Tabs.Clear();
            this.FoundFilePaths = new ArrayList();
            this.panMain.Controls.Clear();
            this.TreeViewControls = new ArrayList();
            
            try
            {
                string[] RootDirectories = this.App.BRADELIO_UI_DIR.Split(';');
                string[] AllTreeViewItems = this.TreeViewItems.Split(';');
                string[] AllTreeViewSearch = this.TreeViewSearch.Split(';');

                string FoundDir = "";
                string TypeDir = "";

                //for each tree view item (menu file)...
                foreach (string tvItemName in AllTreeViewItems)
                {
                    // Empty entries, such as those from a trailing or doubled semicolon, are
                    // skipped.
                    if (tvItemName.Length > 0)
                    {
                        string tvPath = tvItemName;
                        bool begin_group = false;
                        if (tvItemName.StartsWith("|"))
                        {
                            tvPath = tvItemName.Substring(1);
                            begin_group = true;
                        }

                        //for each root directory of application package...
                        foreach (string RootDir in RootDirectories)
                        {
                            if (RootDir.Length > 0)
                            {
                                if (AllTreeViewSearch.Length > 0)
                                {
                                    // Each subfolder is tried in turn, stopping at the first hit.
                                    // For example, with TreeViewSearch "A;B" and item "Main", the
                                    // code looks for Main.xml under RootDir/UI.Menus/A and then
                                    // under RootDir/UI.Menus/B.
                                    foreach (string ss in AllTreeViewSearch)
                                    {
                                        TypeDir = "Menu";
                                        FoundDir = FileSystemHelper.FindFile(RootDir + "/UI.Menus" + @"/" + ss, tvPath + ".xml");
                                        if (FoundDir.Length > 0) break;
                                    }
                                }
                                else
                                {
                                    TypeDir = "Menu";
                                    FoundDir = FileSystemHelper.FindFile(RootDir + "/UI.Menus", tvPath + ".xml");
                                    if (FoundDir.Length > 0) break;
                                }

                                if (FoundDir.Length > 1)
                                {
                                    //clean the found path of double slashes...
                                    FoundDir = FoundDir.Replace("\\", "/");
                                    // Every slash after the first character is collapsed, so a
                                    // leading double slash survives. For example,
                                    // "\\\\srv\\x//m.xml" becomes "//srv/x//m.xml" and then
                                    // "//srv/x/m.xml".
                                    FoundDir = FoundDir.Substring(0, 1) + FoundDir.Substring(1).Replace("//", "/");

                                    // The first root whose file loads wins; if loading fails, the
                                    // next root is tried for the same item.
                                    if (TypeDir == "Menu" && this.AppendTreeViewMenu(FoundDir, begin_group) == true)
                                    {
                                        this.FoundFilePaths.Add(FoundDir);
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception stops the remaining items, but tabs that were already added are
                // kept and counted below.
                MessageBox.Show("Error while loading TreeView:\n\n" + ex.Message);
            }

            if (this.TreeViewTabs.Tabs.Count <= 0)
                return false;

            //display first control only...
            try
            {
                this.HideAll();
                if (this.TreeViewTabs.Tabs.Count > 0)
                {
                    // When index 0 is already selected, no SelectedTabChanged is raised, so the
                    // first control is made visible directly; otherwise setting the index lets the
                    // handler show it.
                    if (this.TreeViewTabs.SelectedTabIndex == 0)
                        (this.TreeViewTabs.Tabs[0].Tag as TreeViewControl).Visible = true;
                    else
                        this.TreeViewTabs.SelectedTabIndex = 0;
                }
            }
            catch { }

            //show form, if it should be displayed...
            try
            {
                if (this.App.UseAutohide == false && this.TreeViewVisible == true)
                {
                    this.Show();
                }
            }
            catch { }

            return true;
        }

        #endregion

        #region Private Functions
        /// <summary>
        /// On success, the control is added to panMain and its tab's Tag points to it. On failure
        /// nothing is added and false is returned.
        /// </summary>
        private bool AppendTreeViewMenu(string menu_filepath, bool begin_group)
        {
            TreeViewControl TView = new TreeViewControl(App, this);

            if (TView.LoadTreeView(menu_filepath))
            {
                TView.Dock = DockStyle.Fill;
                this.panMain.Controls.Add(TView);

                DevComponents.DotNetBar.TabItem tab = new DevComponents.DotNetBar.TabItem();
                tab.Text = TView.TreeViewDisplay;
                tab.Tooltip = TView.TreeViewTooltip;
                tab.Tag = TView;
                this.TreeViewTabs.Tabs.Add(tab);
                return true;
            }
            return false;
        }

        private bool AppendTreeViewButton(string button_filepath, bool begin_group)
        {
            return true;
        }
        #endregion
        #region Designer ****************************************************
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TreeViewForm));
            this.panMain = new System.Windows.Forms.Panel();
            this.TreeViewTabs = new DevComponents.DotNetBar.TabStrip();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.TreeViewStatus = new System.Windows.Forms.ToolStripStatusLabel();
            this.statusStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panMain
            // 
            this.panMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panMain.BackColor = System.Drawing.Color.LightSteelBlue;
            this.panMain.Location = new System.Drawing.Point(1, 30);
            this.panMain.Name = "panMain";
            this.panMain.Size = new System.Drawing.Size(495, 202);
            this.panMain.TabIndex = 4;
            // 
            // TreeViewTabs
            // 
            this.TreeViewTabs.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TreeViewTabs.AutoSelectAttachedControl = true;
            this.TreeViewTabs.CanReorderTabs = false;
            this.TreeViewTabs.CloseButtonOnTabsAlwaysDisplayed = false;
            this.TreeViewTabs.CloseButtonVisible = false;
            this.TreeViewTabs.Cursor = System.Windows.Forms.Cursors.Default;
            this.TreeViewTabs.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TreeViewTabs.Location = new System.Drawing.Point(0, 0);
            this.TreeViewTabs.Name = "TreeViewTabs";
            this.TreeViewTabs.SelectedTab = null;
            this.TreeViewTabs.SelectedTabFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TreeViewTabs.ShowFocusRectangle = false;
            this.TreeViewTabs.Size = new System.Drawing.Size(501, 30);
            this.TreeViewTabs.Style = DevComponents.DotNetBar.eTabStripStyle.VS2005;
            this.TreeViewTabs.TabAlignment = DevComponents.DotNetBar.eTabStripAlignment.Left;
            this.TreeViewTabs.TabIndex = 3;
            this.TreeViewTabs.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox;
            this.TreeViewTabs.TabStop = false;
            this.TreeViewTabs.SelectedTabChanging += new DevComponents.DotNetBar.TabStrip.SelectedTabChangingEventHandler(this.TreeViewTabs_SelectedTabChanging);
            this.TreeViewTabs.SelectedTabChanged += new DevComponents.DotNetBar.TabStrip.SelectedTabChangedEventHandler(this.TreeViewTabs_SelectedTabChanged);
            // 
            // statusStrip1
            // 
            this.statusStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible;
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.TreeViewStatus});
            this.statusStrip1.Location = new System.Drawing.Point(0, 233);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(499, 22);
            this.statusStrip1.TabIndex = 5;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // TreeViewStatus
            // 
            this.TreeViewStatus.BackColor = System.Drawing.SystemColors.Control;
            this.TreeViewStatus.Name = "TreeViewStatus";
            this.TreeViewStatus.Size = new System.Drawing.Size(484, 17);
            this.TreeViewStatus.Spring = true;
            this.TreeViewStatus.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            // 
            // TreeViewForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.LightSteelBlue;
            this.ClientSize = new System.Drawing.Size(499, 255);
            this.Controls.Add(this.panMain);
            this.Controls.Add(this.TreeViewTabs);
            this.Controls.Add(this.statusStrip1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "TreeViewForm";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Bradelio UI TreeView";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.TreeViewForm_FormClosing);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Panel panMain;
        private DevComponents.DotNetBar.TabStrip TreeViewTabs;
        private StatusStrip statusStrip1;
        /// <summary>
        /// SetStatus writes its messages here; Spring makes the label fill the status strip's
        /// width.
        /// </summary>
        private ToolStripStatusLabel TreeViewStatus;
        #endregion
    }
}

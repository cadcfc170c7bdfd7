/*
 * Builds a tool window that shows one tab per XML list file found on disk, each tab holding a
 * TabListControl. LoadTabList restores the saved size, location and visibility, registers the
 * window with the host through App.SendMessage, then looks up each configured list name under the
 * UI directories and passes the first match to AppendTabList. Tab index 0 is a hidden designer
 * tab, so real lists start at index 1, and selection and PreviousTab respect that.
 * StartTabListCommand shows and focuses the window; closing it normally only hides it.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using System.Xml;
using System.IO;

namespace APP.Bradelio.TabList {
    internal class TabListForm : System.Windows.Forms.Form {
        internal string ApplicationWindow = "0";
        private DevComponents.DotNetBar.TabControl tabControl1;
        private DevComponents.DotNetBar.TabItem tabItem1;
        private DevComponents.DotNetBar.TabControlPanel tabControlPanel1;
        private System.ComponentModel.IContainer components;

        internal String TabListItems;
        internal String TabListSearch;
        /// <summary>
        /// Created in LoadTabList before any tab is appended; holds the full path of each file that
        /// became a tab, in tab order, and is written to the startup log.
        /// </summary>
        internal ArrayList TabListFilePaths;

        /// <summary>
        /// Both stay zero until LoadTabList reads the saved settings.
        /// </summary>
        internal Point TabListLocation = new Point(0, 0);
        internal System.Drawing.Size TabListSize = new System.Drawing.Size(0, 0);
        internal bool TabListVisible;
        /// <summary>
        /// When true, ListForm_Closing lets the form really close instead of hiding it;
        /// StartTabListCommand resets it to false each time the window is shown.
        /// </summary>
        internal bool IssuedCommand = false;

        private Application App = null;

        internal TabListForm(Application app)
            : base() {
            App = app;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // Hooked after InitializeComponent so tabControl1 exists; each tab change moves focus
            // into that tab's list control.
            tabControl1.TabStrip.SelectedTabChanged += new DevComponents.DotNetBar.TabStrip.SelectedTabChangedEventHandler(TabStrip_SelectedTabChanged);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing) {
                if (components != null) {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TabListForm));
            this.tabControl1 = new DevComponents.DotNetBar.TabControl();
            this.tabControlPanel1 = new DevComponents.DotNetBar.TabControlPanel();
            this.tabItem1 = new DevComponents.DotNetBar.TabItem(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl1)).BeginInit();
            this.tabControl1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.CanReorderTabs = false;
            this.tabControl1.Controls.Add(this.tabControlPanel1);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Location = new System.Drawing.Point(0, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedTabFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.tabControl1.SelectedTabIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(432, 326);
            this.tabControl1.TabIndex = 0;
            this.tabControl1.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox;
            this.tabControl1.Tabs.Add(this.tabItem1);
            this.tabControl1.Text = "tabControl1";
            // 
            // tabControlPanel1
            // 
            this.tabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlPanel1.Location = new System.Drawing.Point(0, 26);
            this.tabControlPanel1.Name = "tabControlPanel1";
            this.tabControlPanel1.Padding = new System.Windows.Forms.Padding(1);
            this.tabControlPanel1.Size = new System.Drawing.Size(432, 300);
            this.tabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((int)(((byte)(142)))), ((int)(((byte)(179)))), ((int)(((byte)(231)))));
            this.tabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(((int)(((byte)(223)))), ((int)(((byte)(237)))), ((int)(((byte)(254)))));
            this.tabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.Etched;
            this.tabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(((int)(((byte)(59)))), ((int)(((byte)(97)))), ((int)(((byte)(156)))));
            this.tabControlPanel1.Style.BorderSide = ((DevComponents.DotNetBar.eBorderSide)(((DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right)
            | DevComponents.DotNetBar.eBorderSide.Bottom)));
            this.tabControlPanel1.Style.GradientAngle = 90;
            this.tabControlPanel1.TabIndex = 1;
            this.tabControlPanel1.TabItem = this.tabItem1;
            // 
            // tabItem1
            // 
            this.tabItem1.AttachedControl = this.tabControlPanel1;
            this.tabItem1.Name = "tabItem1";
            this.tabItem1.Text = "tabItem1";
            this.tabItem1.Visible = false;
            // 
            // TabListForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(432, 326);
            this.Controls.Add(this.tabControl1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "TabListForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Bradelio UI TabList";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.ListForm_Closing);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl1)).EndInit();
            this.tabControl1.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion

        /// <summary>
        /// Escape goes through Close, so ListForm_Closing usually turns it into a hide; returning
        /// true keeps the key from reaching child controls.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message m, Keys keyData) {
            if (keyData == Keys.Escape) {
                this.Close();
                return true;
            }
            return base.ProcessCmdKey(ref m, keyData);
        }

        internal string StartTabListCommand() {
            // Under autohide the other command windows are hidden first so only this one is on
            // screen.
            if (App.UseAutohide) {
                App.HideAllCommandWindows();
            }

            this.IssuedCommand = false;
            this.Show();
            this.Focus();

            // With no list loaded the hidden designer tab stays selected; its panel holds nothing
            // to focus.
            if (this.tabControl1.SelectedTab.AttachedControl.Controls.Count > 0) {
                this.tabControl1.SelectedTab.AttachedControl.Controls[0].Focus();
            }
            // Always returns an empty string.
            return "";
        }

        /// <summary>
        /// Adds one tab for a list file; if the XML cannot be loaded it returns without adding a
        /// tab or recording the path. The tab text comes from the root List element's display
        /// attribute, trimmed, falling back to list_name, so a display of "  " yields a tab named
        /// after the file item.
        /// </summary>
        private void AppendTabList(string list_name, string list_fullpath) {
            XmlDocument xmlDoc = null;
            try {
                xmlDoc = new XmlDocument();
                xmlDoc.Load(list_fullpath);
            }
            catch {
                return;
            }

            string list_display = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(xmlDoc, "/List", "display");
            list_display = list_display.Trim();
            if (list_display == "") {
                list_display = list_name;
            }

            DevComponents.DotNetBar.TabItem ti = new DevComponents.DotNetBar.TabItem();
            DevComponents.DotNetBar.TabControlPanel tcp = new DevComponents.DotNetBar.TabControlPanel();
            tcp.Dock = DockStyle.Fill;
            // The tab and panel are created before licensing is checked, so a rejected file still
            // gets a tab.
            tabControl1.Tabs.Add(ti);
            tabControl1.Controls.Add(tcp);
            ti.AttachedControl = tcp;
            ti.Text = list_display;
            tcp.TabItem = ti;

            // A rejected document has its columns replaced by a single error column and its items
            // by one empty item, and the tab text gains " (error)"; its path is still recorded
            // below.
            if (!App.Licensing.ValidateXmlDocument(xmlDoc, "/List")) {
                string columns_content = "<Column name=\"col1\" display=\"Error - Invalid TabList file.  TabList not loaded.\" width=\"600\" />";
                string listitems_content = "<ListItems><ListItem /></ListItems>";
                BRIVABEX.Helpers.XmlHelper.SetInnerXml(xmlDoc, "/List/Columns", columns_content);
                BRIVABEX.Helpers.XmlHelper.SetInnerXml(xmlDoc, "/List/ListItems", listitems_content);
                ti.Text += " (error)";
            }

            TabListControl tlc = new TabListControl(App);
            tlc.Dock = DockStyle.Fill;
            tlc.LoadList(list_display, xmlDoc);

            tcp.Controls.Add(tlc);

            // Recorded only after the control is in place, so TabListFilePaths matches the tabs
            // that were built.
            this.TabListFilePaths.Add(list_fullpath);
            tabControl1.RecalcLayout();
        }

        internal void LoadTabList() {
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
            App.AppendToStartupLog("-- TabList\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");

            //
            // Read External Form Settings 
            //
            try {
                int localx = 0;
                int localy = 0;
                int localwidth = 0;
                int localheight = 0;
                bool localvisible = false;
                // User settings win; only when they report nothing found do the application
                // settings fill the same variables. If neither sets them the window gets zero size
                // at 0,0.
                if (!App.UserSettings.GetTabListFormSettings(ref localx, ref localy, ref localwidth, ref localheight, ref localvisible)) {
                    App.Settings.GetTabListFormSettings(ref localx, ref localy, ref localwidth, ref localheight, ref localvisible);
                }
                this.TabListLocation = new Point(localx, localy);
                this.TabListSize = new Size(localwidth, localheight);
                this.TabListVisible = localvisible;

                // Reading Handle forces the window handle to exist so the host can own it and pin
                // it by its top-left corner. Any exception in this block is swallowed, leaving the
                // remaining placement steps undone, but tab loading still runs.
                App.SendMessage("SetAppWindowOwned:" + this.Handle.ToString());
                App.SendMessage("AddPinnedWindow:" + this.Handle.ToString() + ",TopLeft");

                this.Size = this.TabListSize;
                App.SetAnchoredLocation(this, "TopLeft", TabListLocation.X, TabListLocation.Y);
            }
            catch { }

            //
            // Search for TabList files and add tabs
            //
            try {
                this.TabListFilePaths = new ArrayList();
                this.TabListSearch = App.Settings.GetTabListSearch();
                this.TabListItems = App.Settings.GetTabListItems();

                // All three settings are semicolon lists and empty segments are skipped. Order is
                // list name, then UI directory, then search subfolder: with items "A;B",
                // directories "d1;d2" and search "s1;s2", A is looked for in d1/UI.TabLists/s1,
                // d1/UI.TabLists/s2, then d2/UI.TabLists/s1 and so on.
                string[] app_path_array = App.BRADELIO_UI_DIR.Split(';');
                string[] tablist_array = TabListItems.Split(';');
                string[] tabdirs_array = TabListSearch.Split(';');
                foreach (string tablist_item in tablist_array) {
                    if (tablist_item.Length > 0) {
                        foreach (string app_path in app_path_array) {
                            if (app_path.Length > 0) {
                                if (this.TabListSearch.Length > 0) {
                                    foreach (string tabdir in tabdirs_array) {
                                        if (tabdir.Length > 0) {
                                            string tab_full_path = BRIVABEX.Helpers.FileSystemHelper.FindFile(app_path + @"/UI.TabLists/" + tabdir, tablist_item + ".xml");
                                            if ((tab_full_path.Length > 0) && (File.Exists(tab_full_path))) {
                                                AppendTabList(tablist_item, tab_full_path);
                                                // This break leaves only the subfolder loop, so the
                                                // same list name found under a second UI directory
                                                // is appended again as another tab.
                                                break;
                                            }
                                        }
                                    }
                                }
                                else {
                                    string tab_full_path = BRIVABEX.Helpers.FileSystemHelper.FindFile(app_path + @"/UI.TabLists", tablist_item + ".xml");
                                    if ((tab_full_path.Length > 0) && File.Exists(tab_full_path)) {
                                        AppendTabList(tablist_item, tab_full_path);
                                        // Without a search setting, this break leaves the UI
                                        // directory loop, so the first directory holding the file
                                        // wins.
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch { }

            try {
                // Selects the first real list; with no list found the hidden tab 0 stays selected.
                if (this.tabControl1.Tabs.Count > 1) {
                    this.tabControl1.SelectedTabIndex = 1;
                }
            }
            catch { }

            //
            // Restore visibility of tab list
            //
            try {
                // Shown only when it was saved as visible and autohide is off; under autohide it
                // appears only through StartTabListCommand.
                if (!App.UseAutohide & TabListVisible) {
                    this.Show();
                }
            }
            catch { }

            App.AppendToStartupLog("      Location: ");
            App.AppendToStartupLog(this.TabListLocation.ToString() + ", ");
            App.AppendToStartupLog(this.TabListSize.ToString() + ", ");
            App.AppendToStartupLog("Visible={" + this.TabListVisible.ToString() + "}\r\n");
            App.AppendToStartupLog("      Search: " + TabListSearch + "\r\n");
            App.AppendToStartupLog("      Items: " + TabListItems + "\r\n");
            App.AppendToStartupLog("      Found File Paths:\r\n");
            App.AppendToStartupLog("      >>>>>>>>>>>>>>>>>>>>>>>>>>>\r\n");
            try {
                foreach (string fp in TabListFilePaths) {
                    App.AppendToStartupLog("        " + fp + "\r\n");
                }
            } catch { }
            App.AppendToStartupLog("      <<<<<<<<<<<<<<<<<<<<<<<<<<<\r\n");
            App.AppendToStartupLog("\r\n");
        }

        /// <summary>
        /// Reapplies the application settings only, with no user-settings lookup as in LoadTabList;
        /// the starting values are whatever the ref arguments carry in.
        /// </summary>
        internal void RestorePosition() {
            int localx = 100;
            int localy = 100;
            int localwidth = 400;
            int localheight = 400;
            bool localvisible = false;
            App.Settings.GetTabListFormSettings(ref localx, ref localy, ref localwidth, ref localheight, ref localvisible);
            this.Size = new Size(localwidth, localheight);
            App.SetAnchoredLocation(this, "TopLeft", localx, localy);

            // Same visibility rule as in LoadTabList.
            if ((!App.UseAutohide) & localvisible) {
                this.Show();
            }
        }

        /// <summary>
        /// Focuses the first control in the newly selected tab's panel, which for a list tab is its
        /// TabListControl.
        /// </summary>
        private void TabStrip_SelectedTabChanged(object sender, DevComponents.DotNetBar.TabStripTabChangedEventArgs e) {
            this.tabControl1.SelectedTab.AttachedControl.Controls[0].Focus();
        }

        internal void NextTab() {
            try {
                // Stops at the last tab rather than wrapping; any exception from the tab strip is
                // swallowed.
                if (this.tabControl1.TabStrip.SelectedTabIndex < (this.tabControl1.TabStrip.Tabs.Count - 1)) {
                    this.tabControl1.TabStrip.SelectedTabIndex++;
                }
            } catch { }
        }

        internal void PreviousTab() {
            try {
                // Stops at index 1 so the hidden tab 0 is never reached: from index 2 it moves to
                // 1, and at 1 it stays.
                if (this.tabControl1.TabStrip.SelectedTabIndex > 1) {
                    this.tabControl1.TabStrip.SelectedTabIndex--;
                }
            } catch { }
        }

        /// <summary>
        /// The close goes ahead only when a command was issued or the application is exiting.
        /// Otherwise the close is cancelled and the form hidden, so its tabs and loaded lists
        /// survive, and under autohide the host is told to start its default command.
        /// </summary>
        private void ListForm_Closing(object sender, CancelEventArgs e) {
            if (IssuedCommand) return;
            if (App.ExitingApplication) return;
            this.Hide();
            e.Cancel = true;

            if (App.UseAutohide) {
                App.SendMessage("StartDefaultCommand");
            }

            return;
        }
    }
}

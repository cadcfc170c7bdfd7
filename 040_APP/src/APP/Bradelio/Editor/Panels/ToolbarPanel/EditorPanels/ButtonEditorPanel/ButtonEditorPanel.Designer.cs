namespace APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.ButtonEditorPanel
{
    using APP.Bradelio.Editor.Controls;

    partial class ButtonEditorPanel
    {
        #region Class Variables ...

            private System.ComponentModel.IContainer components;

            #region Controls

                private ImageFields ucImageFields;

                private System.Windows.Forms.CheckBox chkUstnToolsettings;
                private System.Windows.Forms.TextBox txtAcadCommand;
                private System.Windows.Forms.Label lblAcadCommand;
                private System.Windows.Forms.Label lblUstnCommand;

                private System.Windows.Forms.Splitter splitter1;
                private System.Windows.Forms.SaveFileDialog saveFileDialog1;
                private System.Windows.Forms.ContextMenu contextTreeNode;
                private System.Windows.Forms.MenuItem menuItem11;
                private System.Windows.Forms.MenuItem CXM_Delete;
                private System.Windows.Forms.OpenFileDialog openFileDialog1;

                private System.Windows.Forms.TextBox txtUstnCommand;
        private System.Windows.Forms.TextBox txtTooltip;
        private System.Windows.Forms.TextBox txtShortcut;
        private System.Windows.Forms.Panel panMicroStation;
        private System.Windows.Forms.Label lblTooltip;
        private System.Windows.Forms.TextBox txtDisplay;
        private System.Windows.Forms.Label lblDisplay;
        private System.Windows.Forms.Label lblShortcut;
        private System.Windows.Forms.Panel panFill;
        private System.Windows.Forms.Panel panMain;
        private System.Windows.Forms.Panel panMainHeader;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.TreeView treeView1;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.Panel panTreeView;
        private DevComponents.DotNetBar.Bar bar1;
        private DevComponents.DotNetBar.ButtonItem btnFileSave;
        private System.Windows.Forms.Panel panLeft;
        private System.Windows.Forms.Panel panImageFields;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Label label10;

            #endregion

        #endregion


        #region Windows Form Designer generated code

            private void InitializeComponent()
            {
                this.components = new System.ComponentModel.Container();
                System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ButtonEditorPanel));
                this.chkUstnToolsettings = new System.Windows.Forms.CheckBox();
                this.txtAcadCommand = new System.Windows.Forms.TextBox();
                this.lblAcadCommand = new System.Windows.Forms.Label();
                this.lblUstnCommand = new System.Windows.Forms.Label();
                this.splitter1 = new System.Windows.Forms.Splitter();
                this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
                this.contextTreeNode = new System.Windows.Forms.ContextMenu();
                this.menuItem11 = new System.Windows.Forms.MenuItem();
                this.CXM_Delete = new System.Windows.Forms.MenuItem();
                this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
                this.txtUstnCommand = new System.Windows.Forms.TextBox();
                this.txtTooltip = new System.Windows.Forms.TextBox();
                this.txtShortcut = new System.Windows.Forms.TextBox();
                this.panMicroStation = new System.Windows.Forms.Panel();
                this.panel4 = new System.Windows.Forms.Panel();
                this.label10 = new System.Windows.Forms.Label();
                this.lblTooltip = new System.Windows.Forms.Label();
                this.txtDisplay = new System.Windows.Forms.TextBox();
                this.lblDisplay = new System.Windows.Forms.Label();
                this.lblShortcut = new System.Windows.Forms.Label();
                this.panFill = new System.Windows.Forms.Panel();
                this.panMain = new System.Windows.Forms.Panel();
                this.panMainHeader = new System.Windows.Forms.Panel();
                this.tabControl1 = new System.Windows.Forms.TabControl();
                this.tabPage1 = new System.Windows.Forms.TabPage();
                this.tabPage2 = new System.Windows.Forms.TabPage();
                this.panImageFields = new System.Windows.Forms.Panel();
                this.label7 = new System.Windows.Forms.Label();
                this.treeView1 = new System.Windows.Forms.TreeView();
                this.imageList1 = new System.Windows.Forms.ImageList(this.components);
                this.panTreeView = new System.Windows.Forms.Panel();
                this.bar1 = new DevComponents.DotNetBar.Bar();
                this.btnFileSave = new DevComponents.DotNetBar.ButtonItem();
                this.panLeft = new System.Windows.Forms.Panel();
                this.panMicroStation.SuspendLayout();
                this.panel4.SuspendLayout();
                this.panFill.SuspendLayout();
                this.panMain.SuspendLayout();
                this.tabControl1.SuspendLayout();
                this.tabPage2.SuspendLayout();
                this.panImageFields.SuspendLayout();
                this.panTreeView.SuspendLayout();
                ((System.ComponentModel.ISupportInitialize)(this.bar1)).BeginInit();
                this.panLeft.SuspendLayout();
                this.SuspendLayout();
                // 
                // chkUstnToolsettings
                // 
                this.chkUstnToolsettings.Location = new System.Drawing.Point(129, 31);
                this.chkUstnToolsettings.Name = "chkUstnToolsettings";
                this.chkUstnToolsettings.Size = new System.Drawing.Size(286, 24);
                this.chkUstnToolsettings.TabIndex = 1;
                this.chkUstnToolsettings.Text = "Refresh MicroStation Tool Settings Window";
                this.chkUstnToolsettings.CheckedChanged += new System.EventHandler(this.UserPanelCheckBox_CheckedChanged);
                // 
                // txtAcadCommand
                // 
                this.txtAcadCommand.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
                this.txtAcadCommand.Location = new System.Drawing.Point(10, 95);
                this.txtAcadCommand.Name = "txtAcadCommand";
                this.txtAcadCommand.Size = new System.Drawing.Size(484, 20);
                this.txtAcadCommand.TabIndex = 2;
                this.txtAcadCommand.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
                // 
                // lblAcadCommand
                // 
                this.lblAcadCommand.Location = new System.Drawing.Point(10, 81);
                this.lblAcadCommand.Name = "lblAcadCommand";
                this.lblAcadCommand.Size = new System.Drawing.Size(152, 16);
                this.lblAcadCommand.TabIndex = 45;
                this.lblAcadCommand.Text = "AutoCAD";
                // 
                // lblUstnCommand
                // 
                this.lblUstnCommand.Location = new System.Drawing.Point(10, 38);
                this.lblUstnCommand.Name = "lblUstnCommand";
                this.lblUstnCommand.Size = new System.Drawing.Size(122, 15);
                this.lblUstnCommand.TabIndex = 41;
                this.lblUstnCommand.Text = "MicroStation";
                // 
                // splitter1
                // 
                this.splitter1.BackColor = System.Drawing.Color.Gray;
                this.splitter1.Location = new System.Drawing.Point(326, 0);
                this.splitter1.Name = "splitter1";
                this.splitter1.Size = new System.Drawing.Size(2, 499);
                this.splitter1.TabIndex = 5;
                this.splitter1.TabStop = false;
                // 
                // contextTreeNode
                // 
                this.contextTreeNode.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuItem11,
            this.CXM_Delete});
                // 
                // menuItem11
                // 
                this.menuItem11.Index = 0;
                this.menuItem11.Text = "-";
                // 
                // CXM_Delete
                // 
                this.CXM_Delete.Index = 1;
                this.CXM_Delete.Text = "&Delete";
                // 
                // txtUstnCommand
                // 
                this.txtUstnCommand.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
                this.txtUstnCommand.Location = new System.Drawing.Point(10, 52);
                this.txtUstnCommand.Name = "txtUstnCommand";
                this.txtUstnCommand.Size = new System.Drawing.Size(484, 20);
                this.txtUstnCommand.TabIndex = 0;
                this.txtUstnCommand.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
                // 
                // txtTooltip
                // 
                this.txtTooltip.Location = new System.Drawing.Point(14, 77);
                this.txtTooltip.Name = "txtTooltip";
                this.txtTooltip.Size = new System.Drawing.Size(429, 20);
                this.txtTooltip.TabIndex = 2;
                this.txtTooltip.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
                // 
                // txtShortcut
                // 
                this.txtShortcut.Location = new System.Drawing.Point(363, 32);
                this.txtShortcut.Name = "txtShortcut";
                this.txtShortcut.Size = new System.Drawing.Size(80, 20);
                this.txtShortcut.TabIndex = 1;
                this.txtShortcut.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
                // 
                // panMicroStation
                // 
                this.panMicroStation.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
                this.panMicroStation.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(220)))), ((int)(((byte)(220)))), ((int)(((byte)(250)))));
                this.panMicroStation.Controls.Add(this.panel4);
                this.panMicroStation.Controls.Add(this.txtUstnCommand);
                this.panMicroStation.Controls.Add(this.chkUstnToolsettings);
                this.panMicroStation.Controls.Add(this.txtAcadCommand);
                this.panMicroStation.Controls.Add(this.lblAcadCommand);
                this.panMicroStation.Controls.Add(this.lblUstnCommand);
                this.panMicroStation.Location = new System.Drawing.Point(14, 168);
                this.panMicroStation.MinimumSize = new System.Drawing.Size(429, 2);
                this.panMicroStation.Name = "panMicroStation";
                this.panMicroStation.Size = new System.Drawing.Size(504, 128);
                this.panMicroStation.TabIndex = 5;
                // 
                // panel4
                // 
                this.panel4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(64)))), ((int)(((byte)(128)))));
                this.panel4.Controls.Add(this.label10);
                this.panel4.Dock = System.Windows.Forms.DockStyle.Top;
                this.panel4.Location = new System.Drawing.Point(0, 0);
                this.panel4.Name = "panel4";
                this.panel4.Size = new System.Drawing.Size(504, 19);
                this.panel4.TabIndex = 78;
                // 
                // label10
                // 
                this.label10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
                this.label10.ForeColor = System.Drawing.Color.White;
                this.label10.Location = new System.Drawing.Point(2, 3);
                this.label10.Name = "label10";
                this.label10.Size = new System.Drawing.Size(413, 16);
                this.label10.TabIndex = 75;
                this.label10.Text = "Button Command  (Issued when clicking on the button item)";
                // 
                // lblTooltip
                // 
                this.lblTooltip.Location = new System.Drawing.Point(14, 62);
                this.lblTooltip.Name = "lblTooltip";
                this.lblTooltip.Size = new System.Drawing.Size(100, 16);
                this.lblTooltip.TabIndex = 71;
                this.lblTooltip.Text = "Tooltip";
                // 
                // txtDisplay
                // 
                this.txtDisplay.Enabled = false;
                this.txtDisplay.Location = new System.Drawing.Point(14, 32);
                this.txtDisplay.Name = "txtDisplay";
                this.txtDisplay.Size = new System.Drawing.Size(343, 20);
                this.txtDisplay.TabIndex = 0;
                this.txtDisplay.TextChanged += new System.EventHandler(this.UserPanelTextBox_TextChanged);
                // 
                // lblDisplay
                // 
                this.lblDisplay.Location = new System.Drawing.Point(14, 17);
                this.lblDisplay.Name = "lblDisplay";
                this.lblDisplay.Size = new System.Drawing.Size(294, 16);
                this.lblDisplay.TabIndex = 68;
                this.lblDisplay.Text = "Button File Name";
                // 
                // lblShortcut
                // 
                this.lblShortcut.Location = new System.Drawing.Point(363, 17);
                this.lblShortcut.Name = "lblShortcut";
                this.lblShortcut.Size = new System.Drawing.Size(56, 16);
                this.lblShortcut.TabIndex = 70;
                this.lblShortcut.Text = "Shortcut";
                // 
                // panFill
                // 
                this.panFill.BackColor = System.Drawing.Color.Gainsboro;
                this.panFill.Controls.Add(this.panMain);
                this.panFill.Dock = System.Windows.Forms.DockStyle.Fill;
                this.panFill.Location = new System.Drawing.Point(326, 0);
                this.panFill.Name = "panFill";
                this.panFill.Size = new System.Drawing.Size(540, 499);
                this.panFill.TabIndex = 4;
                // 
                // panMain
                // 
                this.panMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
                this.panMain.BackColor = System.Drawing.Color.LightSteelBlue;
                this.panMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
                this.panMain.Controls.Add(this.panMainHeader);
                this.panMain.Controls.Add(this.tabControl1);
                this.panMain.Location = new System.Drawing.Point(3, 0);
                this.panMain.Name = "panMain";
                this.panMain.Size = new System.Drawing.Size(537, 480);
                this.panMain.TabIndex = 19;
                // 
                // panMainHeader
                // 
                this.panMainHeader.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
                this.panMainHeader.BackColor = System.Drawing.Color.SteelBlue;
                this.panMainHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
                this.panMainHeader.Location = new System.Drawing.Point(0, -2);
                this.panMainHeader.Name = "panMainHeader";
                this.panMainHeader.Size = new System.Drawing.Size(535, 30);
                this.panMainHeader.TabIndex = 56;
                // 
                // tabControl1
                // 
                this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
                this.tabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
                this.tabControl1.Controls.Add(this.tabPage1);
                this.tabControl1.Controls.Add(this.tabPage2);
                this.tabControl1.Location = new System.Drawing.Point(-2, 3);
                this.tabControl1.Name = "tabControl1";
                this.tabControl1.SelectedIndex = 0;
                this.tabControl1.Size = new System.Drawing.Size(539, 476);
                this.tabControl1.TabIndex = 63;
                this.tabControl1.TabStop = false;
                // 
                // tabPage1
                // 
                this.tabPage1.AutoScroll = true;
                this.tabPage1.BackColor = System.Drawing.Color.LightSteelBlue;
                this.tabPage1.Location = new System.Drawing.Point(4, 25);
                this.tabPage1.Name = "tabPage1";
                this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
                this.tabPage1.Size = new System.Drawing.Size(531, 447);
                this.tabPage1.TabIndex = 1;
                this.tabPage1.Text = "tabPage2";
                // 
                // tabPage2
                // 
                this.tabPage2.AutoScroll = true;
                this.tabPage2.BackColor = System.Drawing.Color.LightSteelBlue;
                this.tabPage2.Controls.Add(this.panImageFields);
                this.tabPage2.Controls.Add(this.txtTooltip);
                this.tabPage2.Controls.Add(this.txtShortcut);
                this.tabPage2.Controls.Add(this.panMicroStation);
                this.tabPage2.Controls.Add(this.txtDisplay);
                this.tabPage2.Controls.Add(this.lblDisplay);
                this.tabPage2.Controls.Add(this.lblShortcut);
                this.tabPage2.Controls.Add(this.lblTooltip);
                this.tabPage2.Location = new System.Drawing.Point(4, 25);
                this.tabPage2.Name = "tabPage2";
                this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
                this.tabPage2.Size = new System.Drawing.Size(531, 447);
                this.tabPage2.TabIndex = 3;
                this.tabPage2.Text = "tabPage4";
                // 
                // panImageFields
                // 
                this.panImageFields.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
                this.panImageFields.Controls.Add(this.label7);
                this.panImageFields.Location = new System.Drawing.Point(14, 107);
                this.panImageFields.Name = "panImageFields";
                this.panImageFields.Size = new System.Drawing.Size(429, 42);
                this.panImageFields.TabIndex = 3;
                // 
                // label7
                // 
                this.label7.AutoSize = true;
                this.label7.Location = new System.Drawing.Point(11, 11);
                this.label7.Name = "label7";
                this.label7.Size = new System.Drawing.Size(175, 13);
                this.label7.TabIndex = 1;
                this.label7.Text = "Controls.ImageFields ucImageFields";
                // 
                // treeView1
                // 
                this.treeView1.AllowDrop = true;
                this.treeView1.BorderStyle = System.Windows.Forms.BorderStyle.None;
                this.treeView1.Dock = System.Windows.Forms.DockStyle.Fill;
                this.treeView1.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText;
                this.treeView1.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
                this.treeView1.FullRowSelect = true;
                this.treeView1.HideSelection = false;
                this.treeView1.ImageIndex = 0;
                this.treeView1.ImageList = this.imageList1;
                this.treeView1.Location = new System.Drawing.Point(10, 10);
                this.treeView1.Name = "treeView1";
                this.treeView1.SelectedImageIndex = 0;
                this.treeView1.ShowNodeToolTips = true;
                this.treeView1.ShowRootLines = false;
                this.treeView1.Size = new System.Drawing.Size(296, 427);
                this.treeView1.TabIndex = 2;
                this.treeView1.DrawNode += new System.Windows.Forms.DrawTreeNodeEventHandler(this.treeView1_DrawNode);
                this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
                this.treeView1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseDown);
                // 
                // imageList1
                // 
                this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
                this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
                this.imageList1.Images.SetKeyName(0, "blank.bmp");
                this.imageList1.Images.SetKeyName(1, "folder.png");
                // 
                // panTreeView
                // 
                this.panTreeView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
                this.panTreeView.BackColor = System.Drawing.Color.White;
                this.panTreeView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
                this.panTreeView.Controls.Add(this.treeView1);
                this.panTreeView.Location = new System.Drawing.Point(3, 27);
                this.panTreeView.Name = "panTreeView";
                this.panTreeView.Padding = new System.Windows.Forms.Padding(10);
                this.panTreeView.Size = new System.Drawing.Size(320, 451);
                this.panTreeView.TabIndex = 0;
                // 
                // bar1
                // 
                this.bar1.AccessibleDescription = "bar1 (bar1)";
                this.bar1.AccessibleName = "bar1";
                this.bar1.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
                this.bar1.Dock = System.Windows.Forms.DockStyle.Top;
                this.bar1.DockSide = DevComponents.DotNetBar.eDockSide.Top;
                this.bar1.Images = this.imageList1;
                this.bar1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnFileSave});
                this.bar1.Location = new System.Drawing.Point(3, 1);
                this.bar1.Name = "bar1";
                this.bar1.Size = new System.Drawing.Size(320, 25);
                this.bar1.Stretch = true;
                this.bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
                this.bar1.TabIndex = 1;
                this.bar1.TabStop = false;
                this.bar1.Text = "bar1";
                // 
                // btnFileSave
                // 
                this.btnFileSave.BeginGroup = true;
                this.btnFileSave.Image = ((System.Drawing.Image)(resources.GetObject("btnFileSave.Image")));
                this.btnFileSave.ImagePaddingHorizontal = 8;
                this.btnFileSave.Name = "btnFileSave";
                this.btnFileSave.ShowSubItems = false;
                this.btnFileSave.Tooltip = "Save current button file";
                this.btnFileSave.Click += new System.EventHandler(this.btnFileSave_Click);
                // 
                // panLeft
                // 
                this.panLeft.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(142)))), ((int)(((byte)(179)))), ((int)(((byte)(231)))));
                this.panLeft.Controls.Add(this.bar1);
                this.panLeft.Controls.Add(this.panTreeView);
                this.panLeft.Dock = System.Windows.Forms.DockStyle.Left;
                this.panLeft.Location = new System.Drawing.Point(0, 0);
                this.panLeft.Name = "panLeft";
                this.panLeft.Padding = new System.Windows.Forms.Padding(3, 1, 3, 21);
                this.panLeft.Size = new System.Drawing.Size(326, 499);
                this.panLeft.TabIndex = 3;
                // 
                // ButtonEditorPanel
                // 
                this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
                this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
                this.Controls.Add(this.splitter1);
                this.Controls.Add(this.panFill);
                this.Controls.Add(this.panLeft);
                this.Name = "ButtonEditorPanel";
                this.Size = new System.Drawing.Size(866, 499);
                this.panMicroStation.ResumeLayout(false);
                this.panMicroStation.PerformLayout();
                this.panel4.ResumeLayout(false);
                this.panFill.ResumeLayout(false);
                this.panMain.ResumeLayout(false);
                this.tabControl1.ResumeLayout(false);
                this.tabPage2.ResumeLayout(false);
                this.tabPage2.PerformLayout();
                this.panImageFields.ResumeLayout(false);
                this.panImageFields.PerformLayout();
                this.panTreeView.ResumeLayout(false);
                ((System.ComponentModel.ISupportInitialize)(this.bar1)).EndInit();
                this.panLeft.ResumeLayout(false);
                this.ResumeLayout(false);

            }
            #endregion
    }
}

namespace QuataNex
{
    partial class CopyLevelReferenceForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CopyLevelReferenceForm));
            this.buttonClose = new System.Windows.Forms.Button();
            this.buttonCopy = new System.Windows.Forms.Button();
            this.buttonImportLevels = new System.Windows.Forms.Button();
            this.buttonSaveSettings = new System.Windows.Forms.Button();
            this.buttonToolTips = new System.Windows.Forms.ToolTip(this.components);
            this.checkBoxTurnOffGlobalDisplay = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanelLevelListings = new System.Windows.Forms.TableLayoutPanel();
            this.groupBoxLevelsToProcess = new System.Windows.Forms.GroupBox();
            this.listBoxLevelsToProcess = new System.Windows.Forms.ListBox();
            this.labelLevelsToProcessTotal = new System.Windows.Forms.Label();
            this.groupBoxAvailableLevels = new System.Windows.Forms.GroupBox();
            this.listBoxAvailableLevels = new System.Windows.Forms.ListBox();
            this.labelAvialableLevelsTotal = new System.Windows.Forms.Label();
            this.buttonAddToProcess = new System.Windows.Forms.Button();
            this.buttonRemoveFromProcess = new System.Windows.Forms.Button();
            this.groupBoxMergeDetails = new System.Windows.Forms.GroupBox();
            this.txtBoxFileName = new System.Windows.Forms.TextBox();
            this.labelFileName = new System.Windows.Forms.Label();
            this.groupBoxLogicalNames = new System.Windows.Forms.GroupBox();
            this.listBoxLogicalNames = new System.Windows.Forms.ListBox();
            this.AboutLinkLabel = new System.Windows.Forms.LinkLabel();
            this.textBoxAvailLevelsSearch = new System.Windows.Forms.TextBox();
            this.labelItemsFound = new System.Windows.Forms.Label();
            this.labelALSelectedItems = new System.Windows.Forms.Label();
            this.labelSeal = new System.Windows.Forms.Label();
            this.tableLayoutPanelLevelListings.SuspendLayout();
            this.groupBoxLevelsToProcess.SuspendLayout();
            this.groupBoxAvailableLevels.SuspendLayout();
            this.groupBoxMergeDetails.SuspendLayout();
            this.groupBoxLogicalNames.SuspendLayout();
            this.SuspendLayout();
            // 
            // buttonClose
            // 
            this.buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonClose.Image = global::QuataNex.Properties.Resources.close;
            this.buttonClose.Location = new System.Drawing.Point(467, 645);
            this.buttonClose.Margin = new System.Windows.Forms.Padding(2);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(53, 27);
            this.buttonClose.TabIndex = 11;
            this.buttonToolTips.SetToolTip(this.buttonClose, "Close App");
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // buttonCopy
            // 
            this.buttonCopy.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCopy.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonCopy.Location = new System.Drawing.Point(358, 645);
            this.buttonCopy.Name = "buttonCopy";
            this.buttonCopy.Size = new System.Drawing.Size(104, 28);
            this.buttonCopy.TabIndex = 10;
            this.buttonCopy.Text = "&Copy";
            this.buttonToolTips.SetToolTip(this.buttonCopy, "Copy current Level selection(s)");
            this.buttonCopy.UseVisualStyleBackColor = true;
            this.buttonCopy.Click += new System.EventHandler(this.buttonCopy_Click);
            // 
            // buttonImportLevels
            // 
            this.buttonImportLevels.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonImportLevels.Image = global::QuataNex.Properties.Resources.import_data;
            this.buttonImportLevels.Location = new System.Drawing.Point(8, 645);
            this.buttonImportLevels.Name = "buttonImportLevels";
            this.buttonImportLevels.Size = new System.Drawing.Size(51, 28);
            this.buttonImportLevels.TabIndex = 7;
            this.buttonToolTips.SetToolTip(this.buttonImportLevels, "Import Levels ...");
            this.buttonImportLevels.UseVisualStyleBackColor = true;
            this.buttonImportLevels.Click += new System.EventHandler(this.buttonImportLevels_Click);
            // 
            // buttonSaveSettings
            // 
            this.buttonSaveSettings.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonSaveSettings.Image = global::QuataNex.Properties.Resources.save;
            this.buttonSaveSettings.Location = new System.Drawing.Point(65, 645);
            this.buttonSaveSettings.Name = "buttonSaveSettings";
            this.buttonSaveSettings.Size = new System.Drawing.Size(51, 28);
            this.buttonSaveSettings.TabIndex = 8;
            this.buttonToolTips.SetToolTip(this.buttonSaveSettings, "Save current Level selection(s)");
            this.buttonSaveSettings.UseVisualStyleBackColor = true;
            this.buttonSaveSettings.Click += new System.EventHandler(this.buttonSaveSettings_Click);
            // 
            // checkBoxTurnOffGlobalDisplay
            // 
            this.checkBoxTurnOffGlobalDisplay.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.checkBoxTurnOffGlobalDisplay.AutoSize = true;
            this.checkBoxTurnOffGlobalDisplay.Location = new System.Drawing.Point(286, 623);
            this.checkBoxTurnOffGlobalDisplay.Name = "checkBoxTurnOffGlobalDisplay";
            this.checkBoxTurnOffGlobalDisplay.Size = new System.Drawing.Size(135, 17);
            this.checkBoxTurnOffGlobalDisplay.TabIndex = 9;
            this.checkBoxTurnOffGlobalDisplay.Text = "Turn Off Global Display";
            this.buttonToolTips.SetToolTip(this.checkBoxTurnOffGlobalDisplay, "Do you want Global Display Off?");
            this.checkBoxTurnOffGlobalDisplay.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanelLevelListings
            // 
            this.tableLayoutPanelLevelListings.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tableLayoutPanelLevelListings.ColumnCount = 3;
            this.tableLayoutPanelLevelListings.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanelLevelListings.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 38F));
            this.tableLayoutPanelLevelListings.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanelLevelListings.Controls.Add(this.groupBoxLevelsToProcess, 2, 0);
            this.tableLayoutPanelLevelListings.Controls.Add(this.groupBoxAvailableLevels, 0, 0);
            this.tableLayoutPanelLevelListings.Controls.Add(this.buttonAddToProcess, 1, 1);
            this.tableLayoutPanelLevelListings.Controls.Add(this.buttonRemoveFromProcess, 1, 2);
            this.tableLayoutPanelLevelListings.Controls.Add(this.labelSeal, 1, 3);
            this.tableLayoutPanelLevelListings.Location = new System.Drawing.Point(8, 215);
            this.tableLayoutPanelLevelListings.Name = "tableLayoutPanelLevelListings";
            this.tableLayoutPanelLevelListings.RowCount = 4;
            this.tableLayoutPanelLevelListings.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanelLevelListings.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanelLevelListings.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanelLevelListings.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanelLevelListings.Size = new System.Drawing.Size(511, 402);
            this.tableLayoutPanelLevelListings.TabIndex = 5;
            // 
            // groupBoxLevelsToProcess
            // 
            this.groupBoxLevelsToProcess.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxLevelsToProcess.Controls.Add(this.listBoxLevelsToProcess);
            this.groupBoxLevelsToProcess.Controls.Add(this.labelLevelsToProcessTotal);
            this.groupBoxLevelsToProcess.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBoxLevelsToProcess.Location = new System.Drawing.Point(277, 3);
            this.groupBoxLevelsToProcess.Name = "groupBoxLevelsToProcess";
            this.tableLayoutPanelLevelListings.SetRowSpan(this.groupBoxLevelsToProcess, 4);
            this.groupBoxLevelsToProcess.Size = new System.Drawing.Size(231, 396);
            this.groupBoxLevelsToProcess.TabIndex = 1;
            this.groupBoxLevelsToProcess.TabStop = false;
            this.groupBoxLevelsToProcess.Text = "Levels To Process";
            // 
            // listBoxLevelsToProcess
            // 
            this.listBoxLevelsToProcess.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listBoxLevelsToProcess.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.listBoxLevelsToProcess.FormattingEnabled = true;
            this.listBoxLevelsToProcess.Location = new System.Drawing.Point(3, 16);
            this.listBoxLevelsToProcess.Name = "listBoxLevelsToProcess";
            this.listBoxLevelsToProcess.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.listBoxLevelsToProcess.Size = new System.Drawing.Size(225, 377);
            this.listBoxLevelsToProcess.TabIndex = 5;
            this.listBoxLevelsToProcess.SelectedIndexChanged += new System.EventHandler(this.listBox_SelectedIndexChanged);
            // 
            // labelLevelsToProcessTotal
            // 
            this.labelLevelsToProcessTotal.AutoSize = true;
            this.labelLevelsToProcessTotal.Location = new System.Drawing.Point(153, 0);
            this.labelLevelsToProcessTotal.Name = "labelLevelsToProcessTotal";
            this.labelLevelsToProcessTotal.Size = new System.Drawing.Size(36, 13);
            this.labelLevelsToProcessTotal.TabIndex = 6;
            this.labelLevelsToProcessTotal.Text = "Total";
            // 
            // groupBoxAvailableLevels
            // 
            this.groupBoxAvailableLevels.Controls.Add(this.listBoxAvailableLevels);
            this.groupBoxAvailableLevels.Controls.Add(this.labelAvialableLevelsTotal);
            this.groupBoxAvailableLevels.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBoxAvailableLevels.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBoxAvailableLevels.Location = new System.Drawing.Point(3, 3);
            this.groupBoxAvailableLevels.Name = "groupBoxAvailableLevels";
            this.tableLayoutPanelLevelListings.SetRowSpan(this.groupBoxAvailableLevels, 4);
            this.groupBoxAvailableLevels.Size = new System.Drawing.Size(230, 396);
            this.groupBoxAvailableLevels.TabIndex = 2;
            this.groupBoxAvailableLevels.TabStop = false;
            this.groupBoxAvailableLevels.Text = "Available Levels";
            // 
            // listBoxAvailableLevels
            // 
            this.listBoxAvailableLevels.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listBoxAvailableLevels.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.listBoxAvailableLevels.FormattingEnabled = true;
            this.listBoxAvailableLevels.Location = new System.Drawing.Point(3, 16);
            this.listBoxAvailableLevels.Name = "listBoxAvailableLevels";
            this.listBoxAvailableLevels.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.listBoxAvailableLevels.Size = new System.Drawing.Size(224, 377);
            this.listBoxAvailableLevels.TabIndex = 3;
            this.listBoxAvailableLevels.SelectedIndexChanged += new System.EventHandler(this.listBox_SelectedIndexChanged);
            // 
            // labelAvialableLevelsTotal
            // 
            this.labelAvialableLevelsTotal.AutoSize = true;
            this.labelAvialableLevelsTotal.Location = new System.Drawing.Point(142, 0);
            this.labelAvialableLevelsTotal.Name = "labelAvialableLevelsTotal";
            this.labelAvialableLevelsTotal.Size = new System.Drawing.Size(36, 13);
            this.labelAvialableLevelsTotal.TabIndex = 1;
            this.labelAvialableLevelsTotal.Text = "Total";
            // 
            // buttonAddToProcess
            // 
            this.buttonAddToProcess.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.buttonAddToProcess.Image = global::QuataNex.Properties.Resources.arrow_right;
            this.buttonAddToProcess.Location = new System.Drawing.Point(239, 135);
            this.buttonAddToProcess.Name = "buttonAddToProcess";
            this.buttonAddToProcess.Size = new System.Drawing.Size(32, 30);
            this.buttonAddToProcess.TabIndex = 4;
            this.buttonAddToProcess.UseVisualStyleBackColor = true;
            this.buttonAddToProcess.Click += new System.EventHandler(this.buttonAddToProcess_Click);
            // 
            // buttonRemoveFromProcess
            // 
            this.buttonRemoveFromProcess.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.buttonRemoveFromProcess.Image = global::QuataNex.Properties.Resources.arrow_left;
            this.buttonRemoveFromProcess.Location = new System.Drawing.Point(239, 237);
            this.buttonRemoveFromProcess.Name = "buttonRemoveFromProcess";
            this.buttonRemoveFromProcess.Size = new System.Drawing.Size(32, 26);
            this.buttonRemoveFromProcess.TabIndex = 6;
            this.buttonRemoveFromProcess.UseVisualStyleBackColor = true;
            this.buttonRemoveFromProcess.Click += new System.EventHandler(this.buttonRemoveFromProcess_Click);
            // 
            // groupBoxMergeDetails
            // 
            this.groupBoxMergeDetails.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxMergeDetails.Controls.Add(this.txtBoxFileName);
            this.groupBoxMergeDetails.Controls.Add(this.labelFileName);
            this.groupBoxMergeDetails.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBoxMergeDetails.Location = new System.Drawing.Point(12, 28);
            this.groupBoxMergeDetails.Name = "groupBoxMergeDetails";
            this.groupBoxMergeDetails.Size = new System.Drawing.Size(507, 59);
            this.groupBoxMergeDetails.TabIndex = 0;
            this.groupBoxMergeDetails.TabStop = false;
            this.groupBoxMergeDetails.Text = "Design File";
            // 
            // txtBoxFileName
            // 
            this.txtBoxFileName.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBoxFileName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtBoxFileName.Location = new System.Drawing.Point(57, 27);
            this.txtBoxFileName.Name = "txtBoxFileName";
            this.txtBoxFileName.ReadOnly = true;
            this.txtBoxFileName.Size = new System.Drawing.Size(444, 20);
            this.txtBoxFileName.TabIndex = 1;
            // 
            // labelFileName
            // 
            this.labelFileName.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelFileName.AutoSize = true;
            this.labelFileName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelFileName.Location = new System.Drawing.Point(6, 30);
            this.labelFileName.Name = "labelFileName";
            this.labelFileName.Size = new System.Drawing.Size(52, 13);
            this.labelFileName.TabIndex = 0;
            this.labelFileName.Text = "Filename:";
            // 
            // groupBoxLogicalNames
            // 
            this.groupBoxLogicalNames.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxLogicalNames.Controls.Add(this.listBoxLogicalNames);
            this.groupBoxLogicalNames.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBoxLogicalNames.Location = new System.Drawing.Point(12, 93);
            this.groupBoxLogicalNames.Name = "groupBoxLogicalNames";
            this.groupBoxLogicalNames.Size = new System.Drawing.Size(508, 116);
            this.groupBoxLogicalNames.TabIndex = 1;
            this.groupBoxLogicalNames.TabStop = false;
            this.groupBoxLogicalNames.Text = "Logical Names Currently In Use";
            // 
            // listBoxLogicalNames
            // 
            this.listBoxLogicalNames.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.listBoxLogicalNames.BackColor = System.Drawing.SystemColors.Control;
            this.listBoxLogicalNames.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.listBoxLogicalNames.FormattingEnabled = true;
            this.listBoxLogicalNames.Location = new System.Drawing.Point(6, 15);
            this.listBoxLogicalNames.Name = "listBoxLogicalNames";
            this.listBoxLogicalNames.SelectionMode = System.Windows.Forms.SelectionMode.None;
            this.listBoxLogicalNames.Size = new System.Drawing.Size(497, 95);
            this.listBoxLogicalNames.TabIndex = 0;
            // 
            // AboutLinkLabel
            // 
            this.AboutLinkLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.AboutLinkLabel.AutoSize = true;
            this.AboutLinkLabel.Font = new System.Drawing.Font("Trebuchet MS", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AboutLinkLabel.Location = new System.Drawing.Point(483, 9);
            this.AboutLinkLabel.Name = "AboutLinkLabel";
            this.AboutLinkLabel.Size = new System.Drawing.Size(36, 16);
            this.AboutLinkLabel.TabIndex = 20;
            this.AboutLinkLabel.TabStop = true;
            this.AboutLinkLabel.Text = "About";
            this.AboutLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.AboutLinkLabel_LinkClicked);
            // 
            // textBoxAvailLevelsSearch
            // 
            this.textBoxAvailLevelsSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.textBoxAvailLevelsSearch.Enabled = false;
            this.textBoxAvailLevelsSearch.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.textBoxAvailLevelsSearch.Location = new System.Drawing.Point(8, 620);
            this.textBoxAvailLevelsSearch.Name = "textBoxAvailLevelsSearch";
            this.textBoxAvailLevelsSearch.Size = new System.Drawing.Size(233, 20);
            this.textBoxAvailLevelsSearch.TabIndex = 21;
            this.textBoxAvailLevelsSearch.Text = "Search Available Levels";
            this.textBoxAvailLevelsSearch.TextChanged += new System.EventHandler(this.textBoxAvailLevelsSearch_TextChanged);
            this.textBoxAvailLevelsSearch.Enter += new System.EventHandler(this.textBoxAvailLevelsSearch_Enter);
            this.textBoxAvailLevelsSearch.Leave += new System.EventHandler(this.textBoxAvailLevelsSearch_Leave);
            // 
            // labelItemsFound
            // 
            this.labelItemsFound.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelItemsFound.AutoSize = true;
            this.labelItemsFound.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelItemsFound.ForeColor = System.Drawing.Color.Green;
            this.labelItemsFound.Location = new System.Drawing.Point(139, 643);
            this.labelItemsFound.Name = "labelItemsFound";
            this.labelItemsFound.Size = new System.Drawing.Size(99, 13);
            this.labelItemsFound.TabIndex = 22;
            this.labelItemsFound.Text = "labelItemsFound";
            this.labelItemsFound.Visible = false;
            // 
            // labelALSelectedItems
            // 
            this.labelALSelectedItems.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelALSelectedItems.AutoSize = true;
            this.labelALSelectedItems.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelALSelectedItems.ForeColor = System.Drawing.Color.Green;
            this.labelALSelectedItems.Location = new System.Drawing.Point(139, 663);
            this.labelALSelectedItems.Name = "labelALSelectedItems";
            this.labelALSelectedItems.Size = new System.Drawing.Size(129, 13);
            this.labelALSelectedItems.TabIndex = 23;
            this.labelALSelectedItems.Text = "labelALSelectedItems";
            this.labelALSelectedItems.Visible = false;
            // 
            // labelSeal
            // 
            this.labelSeal.AutoSize = true;
            this.labelSeal.ForeColor = System.Drawing.SystemColors.InactiveBorder;
            this.labelSeal.Location = new System.Drawing.Point(239, 300);
            this.labelSeal.Name = "labelSeal";
            this.labelSeal.Size = new System.Drawing.Size(32, 13);
            this.labelSeal.TabIndex = 24;
            this.labelSeal.Text = "NORVIVO";
            this.labelSeal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // CopyLevelReferenceForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(527, 685);
            this.Controls.Add(this.labelALSelectedItems);
            this.Controls.Add(this.labelItemsFound);
            this.Controls.Add(this.textBoxAvailLevelsSearch);
            this.Controls.Add(this.AboutLinkLabel);
            this.Controls.Add(this.groupBoxLogicalNames);
            this.Controls.Add(this.checkBoxTurnOffGlobalDisplay);
            this.Controls.Add(this.tableLayoutPanelLevelListings);
            this.Controls.Add(this.groupBoxMergeDetails);
            this.Controls.Add(this.buttonCopy);
            this.Controls.Add(this.buttonSaveSettings);
            this.Controls.Add(this.buttonClose);
            this.Controls.Add(this.buttonImportLevels);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(2);
            this.MaximizeBox = false;
            this.MinimumSize = new System.Drawing.Size(543, 724);
            this.Name = "CopyLevelReferenceForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "PELTELIN Copy Reference Levels";
            this.Load += new System.EventHandler(this.CopyLevelReferenceForm_Load);
            this.tableLayoutPanelLevelListings.ResumeLayout(false);
            this.tableLayoutPanelLevelListings.PerformLayout();
            this.groupBoxLevelsToProcess.ResumeLayout(false);
            this.groupBoxLevelsToProcess.PerformLayout();
            this.groupBoxAvailableLevels.ResumeLayout(false);
            this.groupBoxAvailableLevels.PerformLayout();
            this.groupBoxMergeDetails.ResumeLayout(false);
            this.groupBoxMergeDetails.PerformLayout();
            this.groupBoxLogicalNames.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Button buttonClose;
        private System.Windows.Forms.Button buttonCopy;
        private System.Windows.Forms.Button buttonImportLevels;
        private System.Windows.Forms.Button buttonSaveSettings;
        private System.Windows.Forms.ToolTip buttonToolTips;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelLevelListings;
        private System.Windows.Forms.GroupBox groupBoxLevelsToProcess;
        private System.Windows.Forms.ListBox listBoxLevelsToProcess;
        private System.Windows.Forms.Label labelLevelsToProcessTotal;
        private System.Windows.Forms.GroupBox groupBoxAvailableLevels;
        private System.Windows.Forms.ListBox listBoxAvailableLevels;
        private System.Windows.Forms.Label labelAvialableLevelsTotal;
        private System.Windows.Forms.Button buttonAddToProcess;
        private System.Windows.Forms.Button buttonRemoveFromProcess;
        private System.Windows.Forms.GroupBox groupBoxMergeDetails;
        private System.Windows.Forms.TextBox txtBoxFileName;
        private System.Windows.Forms.Label labelFileName;
        private System.Windows.Forms.CheckBox checkBoxTurnOffGlobalDisplay;
        private System.Windows.Forms.GroupBox groupBoxLogicalNames;
        private System.Windows.Forms.ListBox listBoxLogicalNames;
        internal System.Windows.Forms.LinkLabel AboutLinkLabel;
        private System.Windows.Forms.TextBox textBoxAvailLevelsSearch;
        private System.Windows.Forms.Label labelItemsFound;
        private System.Windows.Forms.Label labelALSelectedItems;
        private System.Windows.Forms.Label labelSeal;
    }
}

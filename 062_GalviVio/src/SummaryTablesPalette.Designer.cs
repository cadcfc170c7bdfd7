using System;

namespace GalviVio
{
	public partial class SummaryTablesPalette
	{
		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null)) {
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component_Designer_Generated_Code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            this.btnCreateSummaryTables = new System.Windows.Forms.Button();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.listBoxSummaryTables = new System.Windows.Forms.ListBox();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.label6 = new System.Windows.Forms.Label();
            this.btnSelectBaselineAlignment = new System.Windows.Forms.Button();
            this.comboBoxBaselineAlignments = new System.Windows.Forms.ComboBox();
            this.toolTipBaselineAlignment = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipCreateSummaryTables = new System.Windows.Forms.ToolTip(this.components);
            this.folderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.checkBoxIncludeEntityManagerObjects = new System.Windows.Forms.CheckBox();
            this.checkBoxIncludeNonAlignmentAssociatedObjects = new System.Windows.Forms.CheckBox();
            this.checkBoxOutputUpperCase = new System.Windows.Forms.CheckBox();
            this.checkBoxIncludeDrainageObjects = new System.Windows.Forms.CheckBox();
            this.checkBoxIncludeXrefFiles = new System.Windows.Forms.CheckBox();
            this.checkBoxCreateCSVFiles = new System.Windows.Forms.CheckBox();
            this.checkBoxOpenOutputFiles = new System.Windows.Forms.CheckBox();
            this.btnDirectoryLookup = new System.Windows.Forms.Button();
            this.txtFileOutputDirectory = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.toolTipOutputDirectoryLookup = new System.Windows.Forms.ToolTip(this.components);
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.currentPayItemFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.legacyPayItemFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.openFileDialogLegacyPayItemFile = new System.Windows.Forms.OpenFileDialog();
            this.groupBox2.SuspendLayout();
            this.groupBox5.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnCreateSummaryTables
            // 
            this.btnCreateSummaryTables.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnCreateSummaryTables.Location = new System.Drawing.Point(0, 575);
            this.btnCreateSummaryTables.Name = "btnCreateSummaryTables";
            this.btnCreateSummaryTables.Size = new System.Drawing.Size(300, 25);
            this.btnCreateSummaryTables.TabIndex = 3;
            this.btnCreateSummaryTables.Text = "Create Summary Tables";
            this.toolTipCreateSummaryTables.SetToolTip(this.btnCreateSummaryTables, "Computes quantity takeoff values and generates summary table Excel spreadsheets.");
            this.btnCreateSummaryTables.UseVisualStyleBackColor = true;
            this.btnCreateSummaryTables.Click += new System.EventHandler(this.btnCreateSummaryTables_Click);
            // 
            // groupBox2
            // 
            this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox2.Controls.Add(this.listBoxSummaryTables);
            this.groupBox2.Location = new System.Drawing.Point(3, 101);
            this.groupBox2.MinimumSize = new System.Drawing.Size(0, 10);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(294, 232);
            this.groupBox2.TabIndex = 1;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Summary Table Options";
            // 
            // listBoxSummaryTables
            // 
            this.listBoxSummaryTables.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listBoxSummaryTables.FormattingEnabled = true;
            this.listBoxSummaryTables.Items.AddRange(new object[] {
            "Summary of Permanent Barriers",
            "Summary of Curb and Traffic Separators",
            "Summary of Ditch Pavement",
            "Summary of Driveways",
            "Summary of Edgedrain",
            "Summary of Erosion Control",
            "Summary of Fencing",
            "Summary of French Drain",
            "Summary of Guardrail",
            "Summary of Mailboxes",
            "Summary of Misc. Asphalt",
            "Summary of Pavement",
            "Summary of Pedestrian Longitudinal Channelizing Devices",
            "Summary of Performance Turf",
            "Summary of Permanent Crash Cushions",
            "Summary of Permanent Crash Cushions 2019",
            "Summary of Railing",
            "Summary of Sidewalk",
            "Summary of Temporary Crash Cushions",
            "Summary of Trench Drain",
            "Summary of Turnouts",
            "Summary of Underdrain",
            "Summary of Utility Adjustments"});
            this.listBoxSummaryTables.Location = new System.Drawing.Point(3, 16);
            this.listBoxSummaryTables.Name = "listBoxSummaryTables";
            this.listBoxSummaryTables.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.listBoxSummaryTables.Size = new System.Drawing.Size(288, 213);
            this.listBoxSummaryTables.TabIndex = 1;
            // 
            // groupBox5
            // 
            this.groupBox5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox5.Controls.Add(this.label6);
            this.groupBox5.Controls.Add(this.btnSelectBaselineAlignment);
            this.groupBox5.Controls.Add(this.comboBoxBaselineAlignments);
            this.groupBox5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox5.Location = new System.Drawing.Point(3, 27);
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Size = new System.Drawing.Size(294, 68);
            this.groupBox5.TabIndex = 0;
            this.groupBox5.TabStop = false;
            this.groupBox5.Text = "Alignment Options";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(6, 22);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(175, 13);
            this.label6.TabIndex = 41;
            this.label6.Text = "Report station and offset relative to:";
            // 
            // btnSelectBaselineAlignment
            // 
            this.btnSelectBaselineAlignment.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSelectBaselineAlignment.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSelectBaselineAlignment.Image = global::GalviVio.Properties.Resources.PickObjects;
            this.btnSelectBaselineAlignment.Location = new System.Drawing.Point(268, 37);
            this.btnSelectBaselineAlignment.Name = "btnSelectBaselineAlignment";
            this.btnSelectBaselineAlignment.Size = new System.Drawing.Size(20, 20);
            this.btnSelectBaselineAlignment.TabIndex = 2;
            this.toolTipBaselineAlignment.SetToolTip(this.btnSelectBaselineAlignment, "Used to graphically select the alignment used to calculate station and offset inf" +
        "ormation from the current drawing.");
            this.btnSelectBaselineAlignment.UseVisualStyleBackColor = true;
            this.btnSelectBaselineAlignment.Click += new System.EventHandler(this.btnSelectBaselineAlignment_Click);
            // 
            // comboBoxBaselineAlignments
            // 
            this.comboBoxBaselineAlignments.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxBaselineAlignments.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.comboBoxBaselineAlignments.FormattingEnabled = true;
            this.comboBoxBaselineAlignments.Items.AddRange(new object[] {
            "<None>"});
            this.comboBoxBaselineAlignments.Location = new System.Drawing.Point(6, 38);
            this.comboBoxBaselineAlignments.Name = "comboBoxBaselineAlignments";
            this.comboBoxBaselineAlignments.Size = new System.Drawing.Size(256, 21);
            this.comboBoxBaselineAlignments.TabIndex = 1;
            this.comboBoxBaselineAlignments.Text = "<None>";
            this.comboBoxBaselineAlignments.DropDown += new System.EventHandler(this.comboBoxBaselineAlignments_DropDown);
            // 
            // folderBrowserDialog
            // 
            this.folderBrowserDialog.Description = "Please select an output file directory:";
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.checkBoxIncludeEntityManagerObjects);
            this.groupBox1.Controls.Add(this.checkBoxIncludeNonAlignmentAssociatedObjects);
            this.groupBox1.Controls.Add(this.checkBoxOutputUpperCase);
            this.groupBox1.Controls.Add(this.checkBoxIncludeDrainageObjects);
            this.groupBox1.Controls.Add(this.checkBoxIncludeXrefFiles);
            this.groupBox1.Controls.Add(this.checkBoxCreateCSVFiles);
            this.groupBox1.Controls.Add(this.checkBoxOpenOutputFiles);
            this.groupBox1.Controls.Add(this.btnDirectoryLookup);
            this.groupBox1.Controls.Add(this.txtFileOutputDirectory);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Location = new System.Drawing.Point(3, 339);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(294, 210);
            this.groupBox1.TabIndex = 2;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Output Options";
            // 
            // checkBoxIncludeEntityManagerObjects
            // 
            this.checkBoxIncludeEntityManagerObjects.AutoSize = true;
            this.checkBoxIncludeEntityManagerObjects.Checked = true;
            this.checkBoxIncludeEntityManagerObjects.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxIncludeEntityManagerObjects.Location = new System.Drawing.Point(6, 64);
            this.checkBoxIncludeEntityManagerObjects.Name = "checkBoxIncludeEntityManagerObjects";
            this.checkBoxIncludeEntityManagerObjects.Size = new System.Drawing.Size(196, 17);
            this.checkBoxIncludeEntityManagerObjects.TabIndex = 3;
            this.checkBoxIncludeEntityManagerObjects.Text = "Include EntityManager Placed Items";
            this.checkBoxIncludeEntityManagerObjects.UseVisualStyleBackColor = true;
            // 
            // checkBoxIncludeNonAlignmentAssociatedObjects
            // 
            this.checkBoxIncludeNonAlignmentAssociatedObjects.AutoSize = true;
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Checked = true;
            this.checkBoxIncludeNonAlignmentAssociatedObjects.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Location = new System.Drawing.Point(6, 87);
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Name = "checkBoxIncludeNonAlignmentAssociatedObjects";
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Size = new System.Drawing.Size(216, 17);
            this.checkBoxIncludeNonAlignmentAssociatedObjects.TabIndex = 4;
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Text = "Include Non-Alignment Associated Items";
            this.checkBoxIncludeNonAlignmentAssociatedObjects.UseVisualStyleBackColor = true;
            // 
            // checkBoxOutputUpperCase
            // 
            this.checkBoxOutputUpperCase.AutoSize = true;
            this.checkBoxOutputUpperCase.Checked = true;
            this.checkBoxOutputUpperCase.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxOutputUpperCase.Enabled = false;
            this.checkBoxOutputUpperCase.Location = new System.Drawing.Point(145, 133);
            this.checkBoxOutputUpperCase.Name = "checkBoxOutputUpperCase";
            this.checkBoxOutputUpperCase.Size = new System.Drawing.Size(117, 17);
            this.checkBoxOutputUpperCase.TabIndex = 7;
            this.checkBoxOutputUpperCase.Text = "Output Upper Case";
            this.checkBoxOutputUpperCase.UseVisualStyleBackColor = true;
            this.checkBoxOutputUpperCase.Visible = false;
            // 
            // checkBoxIncludeDrainageObjects
            // 
            this.checkBoxIncludeDrainageObjects.AutoSize = true;
            this.checkBoxIncludeDrainageObjects.Location = new System.Drawing.Point(6, 110);
            this.checkBoxIncludeDrainageObjects.Name = "checkBoxIncludeDrainageObjects";
            this.checkBoxIncludeDrainageObjects.Size = new System.Drawing.Size(135, 17);
            this.checkBoxIncludeDrainageObjects.TabIndex = 5;
            this.checkBoxIncludeDrainageObjects.Text = "Include Drainage Items";
            this.checkBoxIncludeDrainageObjects.UseVisualStyleBackColor = true;
            // 
            // checkBoxIncludeXrefFiles
            // 
            this.checkBoxIncludeXrefFiles.AutoSize = true;
            this.checkBoxIncludeXrefFiles.Location = new System.Drawing.Point(6, 133);
            this.checkBoxIncludeXrefFiles.Name = "checkBoxIncludeXrefFiles";
            this.checkBoxIncludeXrefFiles.Size = new System.Drawing.Size(107, 17);
            this.checkBoxIncludeXrefFiles.TabIndex = 6;
            this.checkBoxIncludeXrefFiles.Text = "Include Xref Files";
            this.checkBoxIncludeXrefFiles.UseVisualStyleBackColor = true;
            // 
            // checkBoxCreateCSVFiles
            // 
            this.checkBoxCreateCSVFiles.AutoSize = true;
            this.checkBoxCreateCSVFiles.Location = new System.Drawing.Point(6, 156);
            this.checkBoxCreateCSVFiles.Name = "checkBoxCreateCSVFiles";
            this.checkBoxCreateCSVFiles.Size = new System.Drawing.Size(182, 17);
            this.checkBoxCreateCSVFiles.TabIndex = 8;
            this.checkBoxCreateCSVFiles.Text = "Create Corresponding CSV File(s)";
            this.checkBoxCreateCSVFiles.UseVisualStyleBackColor = true;
            // 
            // checkBoxOpenOutputFiles
            // 
            this.checkBoxOpenOutputFiles.AutoSize = true;
            this.checkBoxOpenOutputFiles.Checked = true;
            this.checkBoxOpenOutputFiles.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxOpenOutputFiles.Location = new System.Drawing.Point(6, 179);
            this.checkBoxOpenOutputFiles.Name = "checkBoxOpenOutputFiles";
            this.checkBoxOpenOutputFiles.Size = new System.Drawing.Size(117, 17);
            this.checkBoxOpenOutputFiles.TabIndex = 9;
            this.checkBoxOpenOutputFiles.Text = "Open Output File(s)";
            this.checkBoxOpenOutputFiles.UseVisualStyleBackColor = true;
            // 
            // btnDirectoryLookup
            // 
            this.btnDirectoryLookup.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnDirectoryLookup.Location = new System.Drawing.Point(268, 37);
            this.btnDirectoryLookup.Name = "btnDirectoryLookup";
            this.btnDirectoryLookup.Size = new System.Drawing.Size(20, 20);
            this.btnDirectoryLookup.TabIndex = 2;
            this.btnDirectoryLookup.Text = "...";
            this.toolTipOutputDirectoryLookup.SetToolTip(this.btnDirectoryLookup, "Used to select the Excel file output directory.");
            this.btnDirectoryLookup.UseVisualStyleBackColor = true;
            this.btnDirectoryLookup.Click += new System.EventHandler(this.btnDirectoryLookup_Click);
            // 
            // txtFileOutputDirectory
            // 
            this.txtFileOutputDirectory.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFileOutputDirectory.Location = new System.Drawing.Point(6, 38);
            this.txtFileOutputDirectory.Name = "txtFileOutputDirectory";
            this.txtFileOutputDirectory.Size = new System.Drawing.Size(256, 20);
            this.txtFileOutputDirectory.TabIndex = 1;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(6, 22);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(106, 13);
            this.label2.TabIndex = 1;
            this.label2.Text = "File Output Directory:";
            // 
            // menuStrip1
            // 
            this.menuStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible;
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(300, 24);
            this.menuStrip1.TabIndex = 6;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.loadToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.fileToolStripMenuItem.Text = "File";
            this.fileToolStripMenuItem.ToolTipText = "Select Pay Item File.";
            // 
            // loadToolStripMenuItem
            // 
            this.loadToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.currentPayItemFileToolStripMenuItem,
            this.legacyPayItemFileToolStripMenuItem});
            this.loadToolStripMenuItem.Name = "loadToolStripMenuItem";
            this.loadToolStripMenuItem.Size = new System.Drawing.Size(100, 22);
            this.loadToolStripMenuItem.Text = "Load";
            // 
            // currentPayItemFileToolStripMenuItem
            // 
            this.currentPayItemFileToolStripMenuItem.Name = "currentPayItemFileToolStripMenuItem";
            this.currentPayItemFileToolStripMenuItem.Size = new System.Drawing.Size(184, 22);
            this.currentPayItemFileToolStripMenuItem.Text = "Current Pay Item File";
            this.currentPayItemFileToolStripMenuItem.Click += new System.EventHandler(this.currentPayItemFileToolStripMenuItem_Click);
            // 
            // legacyPayItemFileToolStripMenuItem
            // 
            this.legacyPayItemFileToolStripMenuItem.Name = "legacyPayItemFileToolStripMenuItem";
            this.legacyPayItemFileToolStripMenuItem.Size = new System.Drawing.Size(184, 22);
            this.legacyPayItemFileToolStripMenuItem.Text = "Legacy Pay Item File";
            this.legacyPayItemFileToolStripMenuItem.Click += new System.EventHandler(this.legacyPayItemFileToolStripMenuItem_Click);
            // 
            // openFileDialogLegacyPayItemFile
            // 
            this.openFileDialogLegacyPayItemFile.AddExtension = false;
            this.openFileDialogLegacyPayItemFile.FileName = "AECMERGE.xml";
            this.openFileDialogLegacyPayItemFile.Filter = "XML Files|*.xml";
            this.openFileDialogLegacyPayItemFile.SupportMultiDottedExtensions = true;
            this.openFileDialogLegacyPayItemFile.Title = "Please select legacy pay item file.";
            // 
            // SummaryTablesPalette
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.menuStrip1);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.groupBox5);
            this.Controls.Add(this.btnCreateSummaryTables);
            this.Controls.Add(this.groupBox2);
            this.Name = "SummaryTablesPalette";
            this.Size = new System.Drawing.Size(300, 600);
            this.Load += new System.EventHandler(this.SummaryTablesPalette_Load);
            this.groupBox2.ResumeLayout(false);
            this.groupBox5.ResumeLayout(false);
            this.groupBox5.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		#endregion
		
		#region Component_Designer_Generated_Code

		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.GroupBox groupBox5;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Button btnSelectBaselineAlignment;
		internal System.Windows.Forms.ComboBox comboBoxBaselineAlignments;
		private System.Windows.Forms.ToolTip toolTipCreateSummaryTables;
		private System.Windows.Forms.Button btnCreateSummaryTables;
		private System.Windows.Forms.ToolTip toolTipBaselineAlignment;
		private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Button btnDirectoryLookup;
		private System.Windows.Forms.TextBox txtFileOutputDirectory;
		private System.Windows.Forms.ToolTip toolTipOutputDirectoryLookup;
		private System.Windows.Forms.CheckBox checkBoxCreateCSVFiles;
		private System.Windows.Forms.CheckBox checkBoxOpenOutputFiles;
		private System.Windows.Forms.ListBox listBoxSummaryTables;
		private System.Windows.Forms.CheckBox checkBoxIncludeXrefFiles;
		private System.Windows.Forms.CheckBox checkBoxIncludeDrainageObjects;
		private System.Windows.Forms.CheckBox checkBoxOutputUpperCase;
		private System.Windows.Forms.CheckBox checkBoxIncludeNonAlignmentAssociatedObjects;
		private System.Windows.Forms.CheckBox checkBoxIncludeEntityManagerObjects;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem currentPayItemFileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem legacyPayItemFileToolStripMenuItem;
        private System.Windows.Forms.OpenFileDialog openFileDialogLegacyPayItemFile;

		#endregion
	}
}

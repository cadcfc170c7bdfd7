namespace GalviVio
{
    partial class QuantityReportsPalette
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            if (disposing && (_payItemPaletteSet != null))
            {
                _payItemPaletteSet.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.txtRightOffset = new System.Windows.Forms.TextBox();
            this.txtLeftOffset = new System.Windows.Forms.TextBox();
            this.comboBoxBaselineAlignments = new System.Windows.Forms.ComboBox();
            this.btnSelectBaselineAlignment = new System.Windows.Forms.Button();
            this.label7 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.btnSelectStartingStation = new System.Windows.Forms.Button();
            this.txtEndingStation = new System.Windows.Forms.TextBox();
            this.txtStartingStation = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.btnSelectEndingStation = new System.Windows.Forms.Button();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.btnSelectObjects = new System.Windows.Forms.Button();
            this.comboBoxReportEntents = new System.Windows.Forms.ComboBox();
            this.btnSelectPayItems = new System.Windows.Forms.Button();
            this.btnComputeTakeoff = new System.Windows.Forms.Button();
            this.toolTipPayItemFilters = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipComputeTakeoff = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipBaselineAlignment = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipExtentsAlignment = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipStartStation = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipEndStation = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipSelectObjects = new System.Windows.Forms.ToolTip(this.components);
            this.checkBoxIncludeXrefFiles = new System.Windows.Forms.CheckBox();
            this.checkBoxIncludeDrainageObjects = new System.Windows.Forms.CheckBox();
            this.checkBoxOutputUpperCase = new System.Windows.Forms.CheckBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.checkBoxIncludeNonAlignmentAssociatedObjects = new System.Windows.Forms.CheckBox();
            this.checkBoxIncludeEntityManagerObjects = new System.Windows.Forms.CheckBox();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.currentPayItemFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.legacyPayItemFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.openFileDialogLegacyPayItemFile = new System.Windows.Forms.OpenFileDialog();
            this.testToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.groupBox1.SuspendLayout();
            this.groupBox5.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.txtRightOffset);
            this.groupBox1.Controls.Add(this.txtLeftOffset);
            this.groupBox1.Controls.Add(this.comboBoxBaselineAlignments);
            this.groupBox1.Controls.Add(this.btnSelectBaselineAlignment);
            this.groupBox1.Controls.Add(this.label7);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.label4);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.btnSelectStartingStation);
            this.groupBox1.Controls.Add(this.txtEndingStation);
            this.groupBox1.Controls.Add(this.txtStartingStation);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.btnSelectEndingStation);
            this.groupBox1.Location = new System.Drawing.Point(3, 89);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(294, 175);
            this.groupBox1.TabIndex = 1;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Extents Filtering";
            // 
            // txtRightOffset
            // 
            this.txtRightOffset.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtRightOffset.Enabled = false;
            this.txtRightOffset.Location = new System.Drawing.Point(123, 142);
            this.txtRightOffset.Name = "txtRightOffset";
            this.txtRightOffset.Size = new System.Drawing.Size(139, 20);
            this.txtRightOffset.TabIndex = 42;
            this.txtRightOffset.Text = "9999'";
            this.txtRightOffset.Validating += new System.ComponentModel.CancelEventHandler(this.txtRightOffset_Validating);
            this.txtRightOffset.Validated += new System.EventHandler(this.txtRightOffset_Validated);
            // 
            // txtLeftOffset
            // 
            this.txtLeftOffset.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtLeftOffset.Enabled = false;
            this.txtLeftOffset.Location = new System.Drawing.Point(123, 116);
            this.txtLeftOffset.Name = "txtLeftOffset";
            this.txtLeftOffset.Size = new System.Drawing.Size(139, 20);
            this.txtLeftOffset.TabIndex = 41;
            this.txtLeftOffset.Text = "9999'";
            this.txtLeftOffset.Validating += new System.ComponentModel.CancelEventHandler(this.txtLeftOffset_Validating);
            this.txtLeftOffset.Validated += new System.EventHandler(this.txtLeftOffset_Validated);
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
            this.comboBoxBaselineAlignments.Location = new System.Drawing.Point(6, 35);
            this.comboBoxBaselineAlignments.Name = "comboBoxBaselineAlignments";
            this.comboBoxBaselineAlignments.Size = new System.Drawing.Size(256, 21);
            this.comboBoxBaselineAlignments.TabIndex = 8;
            this.comboBoxBaselineAlignments.Text = "<None>";
            this.comboBoxBaselineAlignments.DropDown += new System.EventHandler(this.comboBoxBaselineAlignments_DropDown);
            this.comboBoxBaselineAlignments.SelectedIndexChanged += new System.EventHandler(this.comboBoxBaselineAlignments_SelectedIndexChanged);
            // 
            // btnSelectBaselineAlignment
            // 
            this.btnSelectBaselineAlignment.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSelectBaselineAlignment.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSelectBaselineAlignment.Image = global::GalviVio.Properties.Resources.PickObjects;
            this.btnSelectBaselineAlignment.Location = new System.Drawing.Point(268, 34);
            this.btnSelectBaselineAlignment.Name = "btnSelectBaselineAlignment";
            this.btnSelectBaselineAlignment.Size = new System.Drawing.Size(20, 20);
            this.btnSelectBaselineAlignment.TabIndex = 9;
            this.toolTipBaselineAlignment.SetToolTip(this.btnSelectBaselineAlignment, "Used to graphically select the alignment used to calculate station and offset information from the current drawing.");
            this.btnSelectBaselineAlignment.UseVisualStyleBackColor = true;
            this.btnSelectBaselineAlignment.Click += new System.EventHandler(this.btnSelectBaselineAlignment_Click);
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(6, 145);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(111, 13);
            this.label7.TabIndex = 40;
            this.label7.Text = "Right Offset Distance:";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(13, 119);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(104, 13);
            this.label1.TabIndex = 39;
            this.label1.Text = "Left Offset Distance:";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(6, 19);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(53, 13);
            this.label4.TabIndex = 37;
            this.label4.Text = "Alignment";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(20, 67);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(68, 13);
            this.label2.TabIndex = 14;
            this.label2.Text = "Start Station:";
            // 
            // btnSelectStartingStation
            // 
            this.btnSelectStartingStation.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSelectStartingStation.Enabled = false;
            this.btnSelectStartingStation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSelectStartingStation.Image = global::GalviVio.Properties.Resources.PickStation;
            this.btnSelectStartingStation.Location = new System.Drawing.Point(268, 64);
            this.btnSelectStartingStation.Name = "btnSelectStartingStation";
            this.btnSelectStartingStation.Size = new System.Drawing.Size(20, 20);
            this.btnSelectStartingStation.TabIndex = 4;
            this.toolTipStartStation.SetToolTip(this.btnSelectStartingStation, "Used to graphically select the starting station value from the current drawing.");
            this.btnSelectStartingStation.UseVisualStyleBackColor = true;
            this.btnSelectStartingStation.Click += new System.EventHandler(this.btnSelectStartingStation_Click);
            // 
            // txtEndingStation
            // 
            this.txtEndingStation.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtEndingStation.Enabled = false;
            this.txtEndingStation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtEndingStation.Location = new System.Drawing.Point(94, 90);
            this.txtEndingStation.Name = "txtEndingStation";
            this.txtEndingStation.Size = new System.Drawing.Size(168, 20);
            this.txtEndingStation.TabIndex = 5;
            this.txtEndingStation.Text = "99+99.99'";
            this.txtEndingStation.Validating += new System.ComponentModel.CancelEventHandler(this.txtEndingStation_Validating);
            this.txtEndingStation.Validated += new System.EventHandler(this.txtEndingStation_Validated);
            // 
            // txtStartingStation
            // 
            this.txtStartingStation.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtStartingStation.Enabled = false;
            this.txtStartingStation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtStartingStation.Location = new System.Drawing.Point(94, 64);
            this.txtStartingStation.Name = "txtStartingStation";
            this.txtStartingStation.Size = new System.Drawing.Size(168, 20);
            this.txtStartingStation.TabIndex = 3;
            this.txtStartingStation.Text = "0+00.00'";
            this.txtStartingStation.Validating += new System.ComponentModel.CancelEventHandler(this.txtStartingStation_Validating);
            this.txtStartingStation.Validated += new System.EventHandler(this.txtStartingStation_Validated);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(23, 93);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(65, 13);
            this.label3.TabIndex = 16;
            this.label3.Text = "End Station:";
            // 
            // btnSelectEndingStation
            // 
            this.btnSelectEndingStation.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSelectEndingStation.Enabled = false;
            this.btnSelectEndingStation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSelectEndingStation.Image = global::GalviVio.Properties.Resources.PickStation;
            this.btnSelectEndingStation.Location = new System.Drawing.Point(268, 91);
            this.btnSelectEndingStation.Name = "btnSelectEndingStation";
            this.btnSelectEndingStation.Size = new System.Drawing.Size(20, 20);
            this.btnSelectEndingStation.TabIndex = 6;
            this.toolTipEndStation.SetToolTip(this.btnSelectEndingStation, "Used to graphically select the ending station value from the current drawing.");
            this.btnSelectEndingStation.UseVisualStyleBackColor = true;
            this.btnSelectEndingStation.Click += new System.EventHandler(this.btnSelectEndingStation_Click);
            // 
            // groupBox5
            // 
            this.groupBox5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox5.Controls.Add(this.btnSelectObjects);
            this.groupBox5.Controls.Add(this.comboBoxReportEntents);
            this.groupBox5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox5.Location = new System.Drawing.Point(3, 27);
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Size = new System.Drawing.Size(294, 56);
            this.groupBox5.TabIndex = 0;
            this.groupBox5.TabStop = false;
            this.groupBox5.Text = "Report Extents";
            // 
            // btnSelectObjects
            // 
            this.btnSelectObjects.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSelectObjects.Enabled = false;
            this.btnSelectObjects.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSelectObjects.Image = global::GalviVio.Properties.Resources.PickObjects;
            this.btnSelectObjects.Location = new System.Drawing.Point(268, 21);
            this.btnSelectObjects.Name = "btnSelectObjects";
            this.btnSelectObjects.Size = new System.Drawing.Size(20, 20);
            this.btnSelectObjects.TabIndex = 2;
            this.toolTipSelectObjects.SetToolTip(this.btnSelectObjects, "Used to graphically select objects from the current drawing.");
            this.btnSelectObjects.UseVisualStyleBackColor = true;
            // 
            // comboBoxReportEntents
            // 
            this.comboBoxReportEntents.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxReportEntents.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.comboBoxReportEntents.FormattingEnabled = true;
            this.comboBoxReportEntents.Items.AddRange(new object[] {
            "Current Drawing",
            "Quantities by Sheet"});
            this.comboBoxReportEntents.Location = new System.Drawing.Point(6, 22);
            this.comboBoxReportEntents.Name = "comboBoxReportEntents";
            this.comboBoxReportEntents.Size = new System.Drawing.Size(256, 21);
            this.comboBoxReportEntents.TabIndex = 1;
            this.comboBoxReportEntents.Text = "Current Drawing";
            this.comboBoxReportEntents.DropDown += new System.EventHandler(this.comboBoxReportEntents_DropDown);
            this.comboBoxReportEntents.SelectedIndexChanged += new System.EventHandler(this.comboBoxReportEntents_SelectedIndexChanged);
            this.comboBoxReportEntents.DropDownClosed += new System.EventHandler(this.comboBoxReportEntents_DropDownClosed);
            // 
            // btnSelectPayItems
            // 
            this.btnSelectPayItems.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnSelectPayItems.Location = new System.Drawing.Point(0, 500);
            this.btnSelectPayItems.Name = "btnSelectPayItems";
            this.btnSelectPayItems.Size = new System.Drawing.Size(300, 25);
            this.btnSelectPayItems.TabIndex = 3;
            this.btnSelectPayItems.Text = "Pay Item Filters";
            this.toolTipPayItemFilters.SetToolTip(this.btnSelectPayItems, "Used to filter quantity takeoff reports by selected pay items only.");
            this.btnSelectPayItems.UseVisualStyleBackColor = true;
            this.btnSelectPayItems.Click += new System.EventHandler(this.btnSelectPayItems_Click);
            // 
            // btnComputeTakeoff
            // 
            this.btnComputeTakeoff.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnComputeTakeoff.Location = new System.Drawing.Point(0, 525);
            this.btnComputeTakeoff.Name = "btnComputeTakeoff";
            this.btnComputeTakeoff.Size = new System.Drawing.Size(300, 25);
            this.btnComputeTakeoff.TabIndex = 4;
            this.btnComputeTakeoff.Text = "Compute Takeoff";
            this.toolTipComputeTakeoff.SetToolTip(this.btnComputeTakeoff, "Computes quantity takeoff values and displays the report output window.");
            this.btnComputeTakeoff.UseVisualStyleBackColor = true;
            this.btnComputeTakeoff.Click += new System.EventHandler(this.btnComputeTakeoff_Click);
            // 
            // checkBoxIncludeXrefFiles
            // 
            this.checkBoxIncludeXrefFiles.AutoSize = true;
            this.checkBoxIncludeXrefFiles.Location = new System.Drawing.Point(9, 88);
            this.checkBoxIncludeXrefFiles.Name = "checkBoxIncludeXrefFiles";
            this.checkBoxIncludeXrefFiles.Size = new System.Drawing.Size(107, 17);
            this.checkBoxIncludeXrefFiles.TabIndex = 4;
            this.checkBoxIncludeXrefFiles.Text = "Include Xref Files";
            this.checkBoxIncludeXrefFiles.UseVisualStyleBackColor = true;
            // 
            // checkBoxIncludeDrainageObjects
            // 
            this.checkBoxIncludeDrainageObjects.AutoSize = true;
            this.checkBoxIncludeDrainageObjects.Location = new System.Drawing.Point(9, 65);
            this.checkBoxIncludeDrainageObjects.Name = "checkBoxIncludeDrainageObjects";
            this.checkBoxIncludeDrainageObjects.Size = new System.Drawing.Size(135, 17);
            this.checkBoxIncludeDrainageObjects.TabIndex = 3;
            this.checkBoxIncludeDrainageObjects.Text = "Include Drainage Items";
            this.checkBoxIncludeDrainageObjects.UseVisualStyleBackColor = true;
            // 
            // checkBoxOutputUpperCase
            // 
            this.checkBoxOutputUpperCase.AutoSize = true;
            this.checkBoxOutputUpperCase.Checked = true;
            this.checkBoxOutputUpperCase.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxOutputUpperCase.Enabled = false;
            this.checkBoxOutputUpperCase.Location = new System.Drawing.Point(145, 88);
            this.checkBoxOutputUpperCase.Name = "checkBoxOutputUpperCase";
            this.checkBoxOutputUpperCase.Size = new System.Drawing.Size(117, 17);
            this.checkBoxOutputUpperCase.TabIndex = 5;
            this.checkBoxOutputUpperCase.Text = "Output Upper Case";
            this.checkBoxOutputUpperCase.UseVisualStyleBackColor = true;
            this.checkBoxOutputUpperCase.Visible = false;
            // 
            // groupBox2
            // 
            this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox2.Controls.Add(this.checkBoxIncludeNonAlignmentAssociatedObjects);
            this.groupBox2.Controls.Add(this.checkBoxIncludeEntityManagerObjects);
            this.groupBox2.Controls.Add(this.checkBoxIncludeDrainageObjects);
            this.groupBox2.Controls.Add(this.checkBoxOutputUpperCase);
            this.groupBox2.Controls.Add(this.checkBoxIncludeXrefFiles);
            this.groupBox2.Location = new System.Drawing.Point(3, 270);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(294, 115);
            this.groupBox2.TabIndex = 2;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Output Options";
            // 
            // checkBoxIncludeNonAlignmentAssociatedObjects
            // 
            this.checkBoxIncludeNonAlignmentAssociatedObjects.AutoSize = true;
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Checked = true;
            this.checkBoxIncludeNonAlignmentAssociatedObjects.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Location = new System.Drawing.Point(9, 42);
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Name = "checkBoxIncludeNonAlignmentAssociatedObjects";
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Size = new System.Drawing.Size(216, 17);
            this.checkBoxIncludeNonAlignmentAssociatedObjects.TabIndex = 2;
            this.checkBoxIncludeNonAlignmentAssociatedObjects.Text = "Include Non-Alignment Associated Items";
            this.checkBoxIncludeNonAlignmentAssociatedObjects.UseVisualStyleBackColor = true;
            // 
            // checkBoxIncludeEntityManagerObjects
            // 
            this.checkBoxIncludeEntityManagerObjects.AutoSize = true;
            this.checkBoxIncludeEntityManagerObjects.Checked = true;
            this.checkBoxIncludeEntityManagerObjects.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxIncludeEntityManagerObjects.Location = new System.Drawing.Point(9, 19);
            this.checkBoxIncludeEntityManagerObjects.Name = "checkBoxIncludeEntityManagerObjects";
            this.checkBoxIncludeEntityManagerObjects.Size = new System.Drawing.Size(199, 17);
            this.checkBoxIncludeEntityManagerObjects.TabIndex = 1;
            this.checkBoxIncludeEntityManagerObjects.Text = "Include Entity Manager Placed Items";
            this.checkBoxIncludeEntityManagerObjects.UseVisualStyleBackColor = true;
            // 
            // menuStrip1
            // 
            this.menuStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible;
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(300, 24);
            this.menuStrip1.TabIndex = 5;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.loadToolStripMenuItem,
            this.testToolStripMenuItem});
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
            this.loadToolStripMenuItem.Size = new System.Drawing.Size(180, 22);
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
            // testToolStripMenuItem
            // 
            this.testToolStripMenuItem.Name = "testToolStripMenuItem";
            this.testToolStripMenuItem.Size = new System.Drawing.Size(180, 22);
            this.testToolStripMenuItem.Text = "Test";
            // 
            // QuantityReportsPalette
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.btnSelectPayItems);
            this.Controls.Add(this.btnComputeTakeoff);
            this.Controls.Add(this.groupBox5);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.menuStrip1);
            this.Name = "QuantityReportsPalette";
            this.Size = new System.Drawing.Size(300, 550);
            this.Load += new System.EventHandler(this.QuantityReportsPalette_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox5.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btnSelectEndingStation;
        private System.Windows.Forms.Button btnSelectStartingStation;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button btnSelectBaselineAlignment;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.GroupBox groupBox5;
        private System.Windows.Forms.Button btnSelectObjects;
        private System.Windows.Forms.Button btnSelectPayItems;
        private System.Windows.Forms.Button btnComputeTakeoff;
        internal System.Windows.Forms.ComboBox comboBoxReportEntents;
        internal System.Windows.Forms.TextBox txtEndingStation;
        internal System.Windows.Forms.TextBox txtStartingStation;
        internal System.Windows.Forms.ComboBox comboBoxBaselineAlignments;
        private System.Windows.Forms.ToolTip toolTipPayItemFilters;
        private System.Windows.Forms.ToolTip toolTipBaselineAlignment;
        private System.Windows.Forms.ToolTip toolTipStartStation;
        private System.Windows.Forms.ToolTip toolTipExtentsAlignment;
        private System.Windows.Forms.ToolTip toolTipEndStation;
        private System.Windows.Forms.ToolTip toolTipSelectObjects;
        private System.Windows.Forms.ToolTip toolTipComputeTakeoff;
        private System.Windows.Forms.TextBox txtRightOffset;
        private System.Windows.Forms.TextBox txtLeftOffset;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label1;
        internal System.Windows.Forms.CheckBox checkBoxIncludeXrefFiles;
        private System.Windows.Forms.CheckBox checkBoxIncludeDrainageObjects;
        private System.Windows.Forms.CheckBox checkBoxOutputUpperCase;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.CheckBox checkBoxIncludeNonAlignmentAssociatedObjects;
        private System.Windows.Forms.CheckBox checkBoxIncludeEntityManagerObjects;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem currentPayItemFileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem legacyPayItemFileToolStripMenuItem;
        private System.Windows.Forms.OpenFileDialog openFileDialogLegacyPayItemFile;
        private System.Windows.Forms.ToolStripMenuItem testToolStripMenuItem;
    }
}

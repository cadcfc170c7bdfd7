namespace GeotechDataManager
{
    partial class LabTestsForm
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
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LabTestsForm));
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.dataGridViewSampleData = new System.Windows.Forms.DataGridView();
            this.sampleTypeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sampleNumberDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.startDepthDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.endDepthDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample1DataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample2DataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample3DataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample4DataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample5DataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample6DataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample7DataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.labTestSampleBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.dataGridViewCoreData = new System.Windows.Forms.DataGridView();
            this.sampleTypeDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sampleNumberDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.startDepthDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.endDepthDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample1DataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample2DataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample3DataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample4DataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample5DataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample6DataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.labTestCoreBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.groupBoxUndisturbedData = new System.Windows.Forms.GroupBox();
            this.dataGridViewUndisturbedData = new System.Windows.Forms.DataGridView();
            this.sampleTypeDataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sampleNumberDataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.startDepthDataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.endDepthDataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample1DataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample2DataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample3DataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample4DataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample5DataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample6DataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sample7DataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.labTestUndisturbedBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.buttonSave = new System.Windows.Forms.Button();
            this.contextMenuStripSample = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.deleteSampleTestToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStripCore = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.deleteCoreTestToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStripUndisturbed = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.deleteUndisturbedTestToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewSampleData)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.labTestSampleBindingSource)).BeginInit();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewCoreData)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.labTestCoreBindingSource)).BeginInit();
            this.groupBoxUndisturbedData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewUndisturbedData)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.labTestUndisturbedBindingSource)).BeginInit();
            this.contextMenuStripSample.SuspendLayout();
            this.contextMenuStripCore.SuspendLayout();
            this.contextMenuStripUndisturbed.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.dataGridViewSampleData);
            this.groupBox1.Location = new System.Drawing.Point(12, 12);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(1020, 200);
            this.groupBox1.TabIndex = 1;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Sample Data Inputs";
            // 
            // dataGridViewSampleData
            // 
            this.dataGridViewSampleData.AllowUserToResizeRows = false;
            this.dataGridViewSampleData.AutoGenerateColumns = false;
            this.dataGridViewSampleData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewSampleData.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.sampleTypeDataGridViewTextBoxColumn,
            this.sampleNumberDataGridViewTextBoxColumn,
            this.startDepthDataGridViewTextBoxColumn,
            this.endDepthDataGridViewTextBoxColumn,
            this.sample1DataGridViewTextBoxColumn,
            this.sample2DataGridViewTextBoxColumn,
            this.sample3DataGridViewTextBoxColumn,
            this.sample4DataGridViewTextBoxColumn,
            this.sample5DataGridViewTextBoxColumn,
            this.sample6DataGridViewTextBoxColumn,
            this.sample7DataGridViewTextBoxColumn});
            this.dataGridViewSampleData.DataSource = this.labTestSampleBindingSource;
            this.dataGridViewSampleData.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewSampleData.Location = new System.Drawing.Point(3, 16);
            this.dataGridViewSampleData.MultiSelect = false;
            this.dataGridViewSampleData.Name = "dataGridViewSampleData";
            this.dataGridViewSampleData.RowHeadersVisible = false;
            this.dataGridViewSampleData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridViewSampleData.Size = new System.Drawing.Size(1014, 181);
            this.dataGridViewSampleData.TabIndex = 0;
            this.dataGridViewSampleData.MouseClick += new System.Windows.Forms.MouseEventHandler(this.dataGridViewSampleData_MouseClick);
            // 
            // sampleTypeDataGridViewTextBoxColumn
            // 
            this.sampleTypeDataGridViewTextBoxColumn.DataPropertyName = "SampleType";
            this.sampleTypeDataGridViewTextBoxColumn.HeaderText = "Sample Type";
            this.sampleTypeDataGridViewTextBoxColumn.Name = "sampleTypeDataGridViewTextBoxColumn";
            this.sampleTypeDataGridViewTextBoxColumn.Visible = false;
            // 
            // sampleNumberDataGridViewTextBoxColumn
            // 
            this.sampleNumberDataGridViewTextBoxColumn.DataPropertyName = "SampleNumber";
            this.sampleNumberDataGridViewTextBoxColumn.HeaderText = "Sample Number";
            this.sampleNumberDataGridViewTextBoxColumn.Name = "sampleNumberDataGridViewTextBoxColumn";
            this.sampleNumberDataGridViewTextBoxColumn.Width = 110;
            // 
            // startDepthDataGridViewTextBoxColumn
            // 
            this.startDepthDataGridViewTextBoxColumn.DataPropertyName = "StartDepth";
            this.startDepthDataGridViewTextBoxColumn.HeaderText = "Start Depth";
            this.startDepthDataGridViewTextBoxColumn.Name = "startDepthDataGridViewTextBoxColumn";
            // 
            // endDepthDataGridViewTextBoxColumn
            // 
            this.endDepthDataGridViewTextBoxColumn.DataPropertyName = "EndDepth";
            this.endDepthDataGridViewTextBoxColumn.HeaderText = "End Depth";
            this.endDepthDataGridViewTextBoxColumn.Name = "endDepthDataGridViewTextBoxColumn";
            // 
            // sample1DataGridViewTextBoxColumn
            // 
            this.sample1DataGridViewTextBoxColumn.DataPropertyName = "Sample1";
            this.sample1DataGridViewTextBoxColumn.HeaderText = "w %";
            this.sample1DataGridViewTextBoxColumn.Name = "sample1DataGridViewTextBoxColumn";
            this.sample1DataGridViewTextBoxColumn.Width = 115;
            // 
            // sample2DataGridViewTextBoxColumn
            // 
            this.sample2DataGridViewTextBoxColumn.DataPropertyName = "Sample2";
            this.sample2DataGridViewTextBoxColumn.HeaderText = "-200";
            this.sample2DataGridViewTextBoxColumn.Name = "sample2DataGridViewTextBoxColumn";
            this.sample2DataGridViewTextBoxColumn.Width = 115;
            // 
            // sample3DataGridViewTextBoxColumn
            // 
            this.sample3DataGridViewTextBoxColumn.DataPropertyName = "Sample3";
            this.sample3DataGridViewTextBoxColumn.HeaderText = "PI";
            this.sample3DataGridViewTextBoxColumn.Name = "sample3DataGridViewTextBoxColumn";
            this.sample3DataGridViewTextBoxColumn.Width = 115;
            // 
            // sample4DataGridViewTextBoxColumn
            // 
            this.sample4DataGridViewTextBoxColumn.DataPropertyName = "Sample4";
            this.sample4DataGridViewTextBoxColumn.HeaderText = "LL";
            this.sample4DataGridViewTextBoxColumn.Name = "sample4DataGridViewTextBoxColumn";
            this.sample4DataGridViewTextBoxColumn.Width = 115;
            // 
            // sample5DataGridViewTextBoxColumn
            // 
            this.sample5DataGridViewTextBoxColumn.DataPropertyName = "Sample5";
            this.sample5DataGridViewTextBoxColumn.HeaderText = "Organic %";
            this.sample5DataGridViewTextBoxColumn.Name = "sample5DataGridViewTextBoxColumn";
            this.sample5DataGridViewTextBoxColumn.Width = 115;
            // 
            // sample6DataGridViewTextBoxColumn
            // 
            this.sample6DataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.sample6DataGridViewTextBoxColumn.DataPropertyName = "Sample6";
            this.sample6DataGridViewTextBoxColumn.HeaderText = "D50";
            this.sample6DataGridViewTextBoxColumn.Name = "sample6DataGridViewTextBoxColumn";
            // 
            // sample7DataGridViewTextBoxColumn
            // 
            this.sample7DataGridViewTextBoxColumn.DataPropertyName = "Sample7";
            this.sample7DataGridViewTextBoxColumn.HeaderText = "";
            this.sample7DataGridViewTextBoxColumn.Name = "sample7DataGridViewTextBoxColumn";
            this.sample7DataGridViewTextBoxColumn.Visible = false;
            // 
            // labTestSampleBindingSource
            // 
            this.labTestSampleBindingSource.DataSource = typeof(PELTELIN.CADD.Common.Xml.LabTest);
            // 
            // groupBox2
            // 
            this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox2.Controls.Add(this.dataGridViewCoreData);
            this.groupBox2.Location = new System.Drawing.Point(12, 218);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(1020, 200);
            this.groupBox2.TabIndex = 2;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Core Data Inputs";
            // 
            // dataGridViewCoreData
            // 
            this.dataGridViewCoreData.AllowUserToResizeRows = false;
            this.dataGridViewCoreData.AutoGenerateColumns = false;
            this.dataGridViewCoreData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewCoreData.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.sampleTypeDataGridViewTextBoxColumn1,
            this.sampleNumberDataGridViewTextBoxColumn1,
            this.startDepthDataGridViewTextBoxColumn1,
            this.endDepthDataGridViewTextBoxColumn1,
            this.sample1DataGridViewTextBoxColumn1,
            this.sample2DataGridViewTextBoxColumn1,
            this.sample3DataGridViewTextBoxColumn1,
            this.sample4DataGridViewTextBoxColumn1,
            this.sample5DataGridViewTextBoxColumn1,
            this.sample6DataGridViewTextBoxColumn1});
            this.dataGridViewCoreData.DataSource = this.labTestCoreBindingSource;
            this.dataGridViewCoreData.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewCoreData.Location = new System.Drawing.Point(3, 16);
            this.dataGridViewCoreData.MultiSelect = false;
            this.dataGridViewCoreData.Name = "dataGridViewCoreData";
            this.dataGridViewCoreData.RowHeadersVisible = false;
            this.dataGridViewCoreData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridViewCoreData.Size = new System.Drawing.Size(1014, 181);
            this.dataGridViewCoreData.TabIndex = 0;
            this.dataGridViewCoreData.MouseClick += new System.Windows.Forms.MouseEventHandler(this.dataGridViewCoreData_MouseClick);
            // 
            // sampleTypeDataGridViewTextBoxColumn1
            // 
            this.sampleTypeDataGridViewTextBoxColumn1.DataPropertyName = "SampleType";
            this.sampleTypeDataGridViewTextBoxColumn1.HeaderText = "Sample Type";
            this.sampleTypeDataGridViewTextBoxColumn1.Name = "sampleTypeDataGridViewTextBoxColumn1";
            this.sampleTypeDataGridViewTextBoxColumn1.Visible = false;
            this.sampleTypeDataGridViewTextBoxColumn1.Width = 120;
            // 
            // sampleNumberDataGridViewTextBoxColumn1
            // 
            this.sampleNumberDataGridViewTextBoxColumn1.DataPropertyName = "SampleNumber";
            this.sampleNumberDataGridViewTextBoxColumn1.HeaderText = "Sample Number";
            this.sampleNumberDataGridViewTextBoxColumn1.Name = "sampleNumberDataGridViewTextBoxColumn1";
            this.sampleNumberDataGridViewTextBoxColumn1.Width = 124;
            // 
            // startDepthDataGridViewTextBoxColumn1
            // 
            this.startDepthDataGridViewTextBoxColumn1.DataPropertyName = "StartDepth";
            this.startDepthDataGridViewTextBoxColumn1.HeaderText = "Start Depth";
            this.startDepthDataGridViewTextBoxColumn1.Name = "startDepthDataGridViewTextBoxColumn1";
            this.startDepthDataGridViewTextBoxColumn1.Width = 124;
            // 
            // endDepthDataGridViewTextBoxColumn1
            // 
            this.endDepthDataGridViewTextBoxColumn1.DataPropertyName = "EndDepth";
            this.endDepthDataGridViewTextBoxColumn1.HeaderText = "End Depth";
            this.endDepthDataGridViewTextBoxColumn1.Name = "endDepthDataGridViewTextBoxColumn1";
            this.endDepthDataGridViewTextBoxColumn1.Width = 124;
            // 
            // sample1DataGridViewTextBoxColumn1
            // 
            this.sample1DataGridViewTextBoxColumn1.DataPropertyName = "Sample1";
            this.sample1DataGridViewTextBoxColumn1.HeaderText = "REC %";
            this.sample1DataGridViewTextBoxColumn1.Name = "sample1DataGridViewTextBoxColumn1";
            this.sample1DataGridViewTextBoxColumn1.Width = 127;
            // 
            // sample2DataGridViewTextBoxColumn1
            // 
            this.sample2DataGridViewTextBoxColumn1.DataPropertyName = "Sample2";
            this.sample2DataGridViewTextBoxColumn1.HeaderText = "RQD %";
            this.sample2DataGridViewTextBoxColumn1.Name = "sample2DataGridViewTextBoxColumn1";
            this.sample2DataGridViewTextBoxColumn1.Width = 128;
            // 
            // sample3DataGridViewTextBoxColumn1
            // 
            this.sample3DataGridViewTextBoxColumn1.DataPropertyName = "Sample3";
            this.sample3DataGridViewTextBoxColumn1.HeaderText = "Gamma (pcf)";
            this.sample3DataGridViewTextBoxColumn1.Name = "sample3DataGridViewTextBoxColumn1";
            this.sample3DataGridViewTextBoxColumn1.Width = 128;
            // 
            // sample4DataGridViewTextBoxColumn1
            // 
            this.sample4DataGridViewTextBoxColumn1.DataPropertyName = "Sample4";
            this.sample4DataGridViewTextBoxColumn1.HeaderText = "Qu (tsf)";
            this.sample4DataGridViewTextBoxColumn1.Name = "sample4DataGridViewTextBoxColumn1";
            this.sample4DataGridViewTextBoxColumn1.Width = 128;
            // 
            // sample5DataGridViewTextBoxColumn1
            // 
            this.sample5DataGridViewTextBoxColumn1.DataPropertyName = "Sample5";
            this.sample5DataGridViewTextBoxColumn1.HeaderText = "Qt (tsf)";
            this.sample5DataGridViewTextBoxColumn1.Name = "sample5DataGridViewTextBoxColumn1";
            this.sample5DataGridViewTextBoxColumn1.Width = 128;
            // 
            // sample6DataGridViewTextBoxColumn1
            // 
            this.sample6DataGridViewTextBoxColumn1.DataPropertyName = "Sample6";
            this.sample6DataGridViewTextBoxColumn1.HeaderText = "";
            this.sample6DataGridViewTextBoxColumn1.Name = "sample6DataGridViewTextBoxColumn1";
            this.sample6DataGridViewTextBoxColumn1.Visible = false;
            // 
            // labTestCoreBindingSource
            // 
            this.labTestCoreBindingSource.DataSource = typeof(PELTELIN.CADD.Common.Xml.LabTest);
            // 
            // groupBoxUndisturbedData
            // 
            this.groupBoxUndisturbedData.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxUndisturbedData.Controls.Add(this.dataGridViewUndisturbedData);
            this.groupBoxUndisturbedData.Location = new System.Drawing.Point(12, 424);
            this.groupBoxUndisturbedData.Name = "groupBoxUndisturbedData";
            this.groupBoxUndisturbedData.Size = new System.Drawing.Size(1020, 200);
            this.groupBoxUndisturbedData.TabIndex = 3;
            this.groupBoxUndisturbedData.TabStop = false;
            this.groupBoxUndisturbedData.Text = "Undisturbed Data Inputs";
            // 
            // dataGridViewUndisturbedData
            // 
            this.dataGridViewUndisturbedData.AllowUserToResizeRows = false;
            this.dataGridViewUndisturbedData.AutoGenerateColumns = false;
            this.dataGridViewUndisturbedData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewUndisturbedData.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.sampleTypeDataGridViewTextBoxColumn2,
            this.sampleNumberDataGridViewTextBoxColumn2,
            this.startDepthDataGridViewTextBoxColumn2,
            this.endDepthDataGridViewTextBoxColumn2,
            this.sample1DataGridViewTextBoxColumn2,
            this.sample2DataGridViewTextBoxColumn2,
            this.sample3DataGridViewTextBoxColumn2,
            this.sample4DataGridViewTextBoxColumn2,
            this.sample5DataGridViewTextBoxColumn2,
            this.sample6DataGridViewTextBoxColumn2,
            this.sample7DataGridViewTextBoxColumn2});
            this.dataGridViewUndisturbedData.DataSource = this.labTestUndisturbedBindingSource;
            this.dataGridViewUndisturbedData.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewUndisturbedData.Location = new System.Drawing.Point(3, 16);
            this.dataGridViewUndisturbedData.MultiSelect = false;
            this.dataGridViewUndisturbedData.Name = "dataGridViewUndisturbedData";
            this.dataGridViewUndisturbedData.RowHeadersVisible = false;
            this.dataGridViewUndisturbedData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridViewUndisturbedData.Size = new System.Drawing.Size(1014, 181);
            this.dataGridViewUndisturbedData.TabIndex = 0;
            this.dataGridViewUndisturbedData.MouseClick += new System.Windows.Forms.MouseEventHandler(this.dataGridViewUndisturbedData_MouseClick);
            // 
            // sampleTypeDataGridViewTextBoxColumn2
            // 
            this.sampleTypeDataGridViewTextBoxColumn2.DataPropertyName = "SampleType";
            this.sampleTypeDataGridViewTextBoxColumn2.HeaderText = "Sample Type";
            this.sampleTypeDataGridViewTextBoxColumn2.Name = "sampleTypeDataGridViewTextBoxColumn2";
            this.sampleTypeDataGridViewTextBoxColumn2.Visible = false;
            // 
            // sampleNumberDataGridViewTextBoxColumn2
            // 
            this.sampleNumberDataGridViewTextBoxColumn2.DataPropertyName = "SampleNumber";
            this.sampleNumberDataGridViewTextBoxColumn2.HeaderText = "Sample Number";
            this.sampleNumberDataGridViewTextBoxColumn2.Name = "sampleNumberDataGridViewTextBoxColumn2";
            this.sampleNumberDataGridViewTextBoxColumn2.Width = 110;
            // 
            // startDepthDataGridViewTextBoxColumn2
            // 
            this.startDepthDataGridViewTextBoxColumn2.DataPropertyName = "StartDepth";
            this.startDepthDataGridViewTextBoxColumn2.HeaderText = "Start Depth";
            this.startDepthDataGridViewTextBoxColumn2.Name = "startDepthDataGridViewTextBoxColumn2";
            // 
            // endDepthDataGridViewTextBoxColumn2
            // 
            this.endDepthDataGridViewTextBoxColumn2.DataPropertyName = "EndDepth";
            this.endDepthDataGridViewTextBoxColumn2.HeaderText = "End Depth";
            this.endDepthDataGridViewTextBoxColumn2.Name = "endDepthDataGridViewTextBoxColumn2";
            // 
            // sample1DataGridViewTextBoxColumn2
            // 
            this.sample1DataGridViewTextBoxColumn2.DataPropertyName = "Sample1";
            this.sample1DataGridViewTextBoxColumn2.HeaderText = "w %";
            this.sample1DataGridViewTextBoxColumn2.Name = "sample1DataGridViewTextBoxColumn2";
            // 
            // sample2DataGridViewTextBoxColumn2
            // 
            this.sample2DataGridViewTextBoxColumn2.DataPropertyName = "Sample2";
            this.sample2DataGridViewTextBoxColumn2.HeaderText = "Gamma (pcf)";
            this.sample2DataGridViewTextBoxColumn2.Name = "sample2DataGridViewTextBoxColumn2";
            // 
            // sample3DataGridViewTextBoxColumn2
            // 
            this.sample3DataGridViewTextBoxColumn2.DataPropertyName = "Sample3";
            this.sample3DataGridViewTextBoxColumn2.HeaderText = "Cr";
            this.sample3DataGridViewTextBoxColumn2.Name = "sample3DataGridViewTextBoxColumn2";
            // 
            // sample4DataGridViewTextBoxColumn2
            // 
            this.sample4DataGridViewTextBoxColumn2.DataPropertyName = "Sample4";
            this.sample4DataGridViewTextBoxColumn2.HeaderText = "Cc";
            this.sample4DataGridViewTextBoxColumn2.Name = "sample4DataGridViewTextBoxColumn2";
            // 
            // sample5DataGridViewTextBoxColumn2
            // 
            this.sample5DataGridViewTextBoxColumn2.DataPropertyName = "Sample5";
            this.sample5DataGridViewTextBoxColumn2.HeaderText = "C alpha";
            this.sample5DataGridViewTextBoxColumn2.Name = "sample5DataGridViewTextBoxColumn2";
            // 
            // sample6DataGridViewTextBoxColumn2
            // 
            this.sample6DataGridViewTextBoxColumn2.DataPropertyName = "Sample6";
            this.sample6DataGridViewTextBoxColumn2.HeaderText = "Cv";
            this.sample6DataGridViewTextBoxColumn2.Name = "sample6DataGridViewTextBoxColumn2";
            // 
            // sample7DataGridViewTextBoxColumn2
            // 
            this.sample7DataGridViewTextBoxColumn2.DataPropertyName = "Sample7";
            this.sample7DataGridViewTextBoxColumn2.HeaderText = "OCR";
            this.sample7DataGridViewTextBoxColumn2.Name = "sample7DataGridViewTextBoxColumn2";
            // 
            // labTestUndisturbedBindingSource
            // 
            this.labTestUndisturbedBindingSource.DataSource = typeof(PELTELIN.CADD.Common.Xml.LabTest);
            // 
            // buttonSave
            // 
            this.buttonSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonSave.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonSave.Location = new System.Drawing.Point(876, 633);
            this.buttonSave.Name = "buttonSave";
            this.buttonSave.Size = new System.Drawing.Size(75, 23);
            this.buttonSave.TabIndex = 4;
            this.buttonSave.Text = "Save";
            this.buttonSave.UseVisualStyleBackColor = true;
            this.buttonSave.Click += new System.EventHandler(this.buttonSave_Click);
            // 
            // contextMenuStripSample
            // 
            this.contextMenuStripSample.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.deleteSampleTestToolStripMenuItem});
            this.contextMenuStripSample.Name = "contextMenuStripSample";
            this.contextMenuStripSample.Size = new System.Drawing.Size(108, 26);
            // 
            // deleteSampleTestToolStripMenuItem
            // 
            this.deleteSampleTestToolStripMenuItem.Name = "deleteSampleTestToolStripMenuItem";
            this.deleteSampleTestToolStripMenuItem.Size = new System.Drawing.Size(107, 22);
            this.deleteSampleTestToolStripMenuItem.Text = "Delete";
            this.deleteSampleTestToolStripMenuItem.Click += new System.EventHandler(this.deleteSampleTestToolStripMenuItem_Click);
            // 
            // contextMenuStripCore
            // 
            this.contextMenuStripCore.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.deleteCoreTestToolStripMenuItem});
            this.contextMenuStripCore.Name = "contextMenuStripCore";
            this.contextMenuStripCore.Size = new System.Drawing.Size(108, 26);
            // 
            // deleteCoreTestToolStripMenuItem
            // 
            this.deleteCoreTestToolStripMenuItem.Name = "deleteCoreTestToolStripMenuItem";
            this.deleteCoreTestToolStripMenuItem.Size = new System.Drawing.Size(107, 22);
            this.deleteCoreTestToolStripMenuItem.Text = "Delete";
            this.deleteCoreTestToolStripMenuItem.Click += new System.EventHandler(this.deleteCoreTestToolStripMenuItem_Click);
            // 
            // contextMenuStripUndisturbed
            // 
            this.contextMenuStripUndisturbed.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.deleteUndisturbedTestToolStripMenuItem});
            this.contextMenuStripUndisturbed.Name = "contextMenuStripUndisturbed";
            this.contextMenuStripUndisturbed.Size = new System.Drawing.Size(108, 26);
            // 
            // deleteUndisturbedTestToolStripMenuItem
            // 
            this.deleteUndisturbedTestToolStripMenuItem.Name = "deleteUndisturbedTestToolStripMenuItem";
            this.deleteUndisturbedTestToolStripMenuItem.Size = new System.Drawing.Size(107, 22);
            this.deleteUndisturbedTestToolStripMenuItem.Text = "Delete";
            this.deleteUndisturbedTestToolStripMenuItem.Click += new System.EventHandler(this.deleteUndisturbedTestToolStripMenuItem_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCancel.Location = new System.Drawing.Point(957, 633);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 5;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // LabTestsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1044, 668);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonSave);
            this.Controls.Add(this.groupBoxUndisturbedData);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximumSize = new System.Drawing.Size(1060, 707);
            this.MinimumSize = new System.Drawing.Size(1060, 707);
            this.Name = "LabTestsForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Lab Tests";
            this.Load += new System.EventHandler(this.LabTestsForm_Load);
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewSampleData)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.labTestSampleBindingSource)).EndInit();
            this.groupBox2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewCoreData)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.labTestCoreBindingSource)).EndInit();
            this.groupBoxUndisturbedData.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewUndisturbedData)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.labTestUndisturbedBindingSource)).EndInit();
            this.contextMenuStripSample.ResumeLayout(false);
            this.contextMenuStripCore.ResumeLayout(false);
            this.contextMenuStripUndisturbed.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.GroupBox groupBoxUndisturbedData;
        private System.Windows.Forms.DataGridView dataGridViewCoreData;
        private System.Windows.Forms.DataGridView dataGridViewUndisturbedData;
        private System.Windows.Forms.BindingSource labTestSampleBindingSource;
        private System.Windows.Forms.BindingSource labTestCoreBindingSource;
        private System.Windows.Forms.BindingSource labTestUndisturbedBindingSource;
        private System.Windows.Forms.Button buttonSave;
        private System.Windows.Forms.DataGridView dataGridViewSampleData;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripSample;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripCore;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripUndisturbed;
        private System.Windows.Forms.ToolStripMenuItem deleteSampleTestToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteCoreTestToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteUndisturbedTestToolStripMenuItem;
        private System.Windows.Forms.DataGridViewTextBoxColumn sampleTypeDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn sampleNumberDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn startDepthDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn endDepthDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample1DataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample2DataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample3DataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample4DataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample5DataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample6DataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample7DataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn sampleTypeDataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sampleNumberDataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn startDepthDataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn endDepthDataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample1DataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample2DataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample3DataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample4DataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample5DataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample6DataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample7DataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sampleTypeDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn sampleNumberDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn startDepthDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn endDepthDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample1DataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample2DataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample3DataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample4DataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample5DataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn sample6DataGridViewTextBoxColumn1;
        private System.Windows.Forms.Button buttonCancel;
    }
}

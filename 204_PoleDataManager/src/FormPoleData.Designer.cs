namespace PoleDataManager
{
    partial class FormPoleData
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
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.buttonLabelLightPoles = new System.Windows.Forms.Button();
            this.dataGridViewLightPoleData = new System.Windows.Forms.DataGridView();
            this.contextMenuStripForLightPolesDataGrid = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.updateLightPolePropertiesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.renumberLightPolesToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.lightPoleDataObjectBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.buttonProcessLightPoles = new System.Windows.Forms.Button();
            this.buttonCreateLightPoleReport = new System.Windows.Forms.Button();
            this.contextMenuStripForLoadCenterDatagrid = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.renumberLoadCentersToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.buttonLabelLoadCenters = new System.Windows.Forms.Button();
            this.dataGridViewLoadCenter = new System.Windows.Forms.DataGridView();
            this.loadCenterElementId = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterEasting = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterNorthing = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterAlignment = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterStation = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterOffset = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterLatitude = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterLongitude = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterPayItemNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterDataObjectBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.buttonProcessLoadCenters = new System.Windows.Forms.Button();
            this.buttonCreateLoadCenterReport = new System.Windows.Forms.Button();
            this.bulkToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.updatePropertiesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.renumberLightPolesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadCenterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.changeLoadCenterNumbersToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.menuStripMainForm = new System.Windows.Forms.MenuStrip();
            this.elementIdDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.poleNumberDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.eastingDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.northingDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.alignmentDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.stationDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.offsetDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.foundationTypeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.armLengthDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.armRise = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireMountingHeightDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireAngle = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.numberOfLuminairesDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireTypeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireMakeModelDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireLumensDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireCCTDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireTiltDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireWattageDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireVoltageDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterNumberDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.circuitNumberDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.maintainingAgencyDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.payItemNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.poleOwnerDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.poleTypeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.latitudeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.longitudeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewLightPoleData)).BeginInit();
            this.contextMenuStripForLightPolesDataGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.lightPoleDataObjectBindingSource)).BeginInit();
            this.contextMenuStripForLoadCenterDatagrid.SuspendLayout();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewLoadCenter)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.loadCenterDataObjectBindingSource)).BeginInit();
            this.menuStripMainForm.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.buttonLabelLightPoles);
            this.groupBox1.Controls.Add(this.dataGridViewLightPoleData);
            this.groupBox1.Controls.Add(this.buttonProcessLightPoles);
            this.groupBox1.Controls.Add(this.buttonCreateLightPoleReport);
            this.groupBox1.Location = new System.Drawing.Point(13, 44);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(1371, 449);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Light Pole Data";
            // 
            // buttonLabelLightPoles
            // 
            this.buttonLabelLightPoles.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonLabelLightPoles.Enabled = false;
            this.buttonLabelLightPoles.Location = new System.Drawing.Point(169, 411);
            this.buttonLabelLightPoles.Name = "buttonLabelLightPoles";
            this.buttonLabelLightPoles.Size = new System.Drawing.Size(157, 23);
            this.buttonLabelLightPoles.TabIndex = 7;
            this.buttonLabelLightPoles.Text = "Label Light Poles";
            this.buttonLabelLightPoles.UseVisualStyleBackColor = true;
            this.buttonLabelLightPoles.Click += new System.EventHandler(this.buttonLabelLightPoles_Click);
            // 
            // dataGridViewLightPoleData
            // 
            this.dataGridViewLightPoleData.AllowUserToOrderColumns = true;
            this.dataGridViewLightPoleData.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridViewLightPoleData.AutoGenerateColumns = false;
            this.dataGridViewLightPoleData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridViewLightPoleData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewLightPoleData.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.elementIdDataGridViewTextBoxColumn,
            this.poleNumberDataGridViewTextBoxColumn,
            this.eastingDataGridViewTextBoxColumn,
            this.northingDataGridViewTextBoxColumn,
            this.alignmentDataGridViewTextBoxColumn,
            this.stationDataGridViewTextBoxColumn,
            this.offsetDataGridViewTextBoxColumn,
            this.foundationTypeDataGridViewTextBoxColumn,
            this.armLengthDataGridViewTextBoxColumn,
            this.armRise,
            this.luminaireMountingHeightDataGridViewTextBoxColumn,
            this.luminaireAngle,
            this.numberOfLuminairesDataGridViewTextBoxColumn,
            this.luminaireTypeDataGridViewTextBoxColumn,
            this.luminaireMakeModelDataGridViewTextBoxColumn,
            this.luminaireLumensDataGridViewTextBoxColumn,
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn,
            this.luminaireCCTDataGridViewTextBoxColumn,
            this.luminaireTiltDataGridViewTextBoxColumn,
            this.luminaireWattageDataGridViewTextBoxColumn,
            this.luminaireVoltageDataGridViewTextBoxColumn,
            this.loadCenterNumberDataGridViewTextBoxColumn,
            this.circuitNumberDataGridViewTextBoxColumn,
            this.maintainingAgencyDataGridViewTextBoxColumn,
            this.payItemNumber,
            this.poleOwnerDataGridViewTextBoxColumn,
            this.poleTypeDataGridViewTextBoxColumn,
            this.latitudeDataGridViewTextBoxColumn,
            this.longitudeDataGridViewTextBoxColumn});
            this.dataGridViewLightPoleData.ContextMenuStrip = this.contextMenuStripForLightPolesDataGrid;
            this.dataGridViewLightPoleData.DataSource = this.lightPoleDataObjectBindingSource;
            this.dataGridViewLightPoleData.Location = new System.Drawing.Point(6, 19);
            this.dataGridViewLightPoleData.Name = "dataGridViewLightPoleData";
            this.dataGridViewLightPoleData.Size = new System.Drawing.Size(1359, 386);
            this.dataGridViewLightPoleData.TabIndex = 0;
            this.dataGridViewLightPoleData.CellMouseDoubleClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewLightPoleData_CellMouseDoubleClick);
            this.dataGridViewLightPoleData.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLightPoleData_CellMouseEnter);
            this.dataGridViewLightPoleData.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLightPoleData_CellMouseLeave);
            this.dataGridViewLightPoleData.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLightPoleData_CellValueChanged);
            this.dataGridViewLightPoleData.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewLightPoleData_ColumnHeaderMouseClick);
            // 
            // contextMenuStripForLightPolesDataGrid
            // 
            this.contextMenuStripForLightPolesDataGrid.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.updateLightPolePropertiesToolStripMenuItem,
            this.renumberLightPolesToolStripMenuItem1});
            this.contextMenuStripForLightPolesDataGrid.Name = "contextMenuStripForRightClick";
            this.contextMenuStripForLightPolesDataGrid.Size = new System.Drawing.Size(225, 48);
            // 
            // updateLightPolePropertiesToolStripMenuItem
            // 
            this.updateLightPolePropertiesToolStripMenuItem.Name = "updateLightPolePropertiesToolStripMenuItem";
            this.updateLightPolePropertiesToolStripMenuItem.Size = new System.Drawing.Size(224, 22);
            this.updateLightPolePropertiesToolStripMenuItem.Text = "Update Light Pole Properties";
            this.updateLightPolePropertiesToolStripMenuItem.Click += new System.EventHandler(this.updateLightPolePropertiesToolStripMenuItem_Click);
            // 
            // renumberLightPolesToolStripMenuItem1
            // 
            this.renumberLightPolesToolStripMenuItem1.Name = "renumberLightPolesToolStripMenuItem1";
            this.renumberLightPolesToolStripMenuItem1.Size = new System.Drawing.Size(224, 22);
            this.renumberLightPolesToolStripMenuItem1.Text = "Renumber Light Poles";
            this.renumberLightPolesToolStripMenuItem1.Click += new System.EventHandler(this.renumberLightPolesToolStripMenuItem1_Click);
            // 
            // lightPoleDataObjectBindingSource
            // 
            this.lightPoleDataObjectBindingSource.DataSource = typeof(LightPoleData.LightPoleDataObject);
            // 
            // buttonProcessLightPoles
            // 
            this.buttonProcessLightPoles.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonProcessLightPoles.Enabled = false;
            this.buttonProcessLightPoles.Location = new System.Drawing.Point(6, 411);
            this.buttonProcessLightPoles.Name = "buttonProcessLightPoles";
            this.buttonProcessLightPoles.Size = new System.Drawing.Size(157, 23);
            this.buttonProcessLightPoles.TabIndex = 3;
            this.buttonProcessLightPoles.Text = "Process/Save Light Poles";
            this.buttonProcessLightPoles.UseVisualStyleBackColor = true;
            this.buttonProcessLightPoles.Click += new System.EventHandler(this.buttonProcessLightPoles_Click);
            // 
            // buttonCreateLightPoleReport
            // 
            this.buttonCreateLightPoleReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCreateLightPoleReport.Location = new System.Drawing.Point(332, 411);
            this.buttonCreateLightPoleReport.Name = "buttonCreateLightPoleReport";
            this.buttonCreateLightPoleReport.Size = new System.Drawing.Size(157, 23);
            this.buttonCreateLightPoleReport.TabIndex = 6;
            this.buttonCreateLightPoleReport.Text = "Create Light Pole Report";
            this.buttonCreateLightPoleReport.UseVisualStyleBackColor = true;
            this.buttonCreateLightPoleReport.Click += new System.EventHandler(this.buttonCreateLightPoleReport_Click);
            // 
            // contextMenuStripForLoadCenterDatagrid
            // 
            this.contextMenuStripForLoadCenterDatagrid.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.renumberLoadCentersToolStripMenuItem});
            this.contextMenuStripForLoadCenterDatagrid.Name = "contextMenuStripForLoadCenterDatagrid";
            this.contextMenuStripForLoadCenterDatagrid.Size = new System.Drawing.Size(202, 26);
            // 
            // renumberLoadCentersToolStripMenuItem
            // 
            this.renumberLoadCentersToolStripMenuItem.Name = "renumberLoadCentersToolStripMenuItem";
            this.renumberLoadCentersToolStripMenuItem.Size = new System.Drawing.Size(201, 22);
            this.renumberLoadCentersToolStripMenuItem.Text = "Renumber Load Centers";
            this.renumberLoadCentersToolStripMenuItem.Click += new System.EventHandler(this.renumberLoadCentersToolStripMenuItem_Click);
            // 
            // groupBox2
            // 
            this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox2.Controls.Add(this.buttonLabelLoadCenters);
            this.groupBox2.Controls.Add(this.dataGridViewLoadCenter);
            this.groupBox2.Controls.Add(this.buttonProcessLoadCenters);
            this.groupBox2.Controls.Add(this.buttonCreateLoadCenterReport);
            this.groupBox2.Location = new System.Drawing.Point(19, 499);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(757, 307);
            this.groupBox2.TabIndex = 1;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Load Center Data";
            // 
            // buttonLabelLoadCenters
            // 
            this.buttonLabelLoadCenters.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonLabelLoadCenters.Enabled = false;
            this.buttonLabelLoadCenters.Location = new System.Drawing.Point(170, 282);
            this.buttonLabelLoadCenters.Name = "buttonLabelLoadCenters";
            this.buttonLabelLoadCenters.Size = new System.Drawing.Size(157, 23);
            this.buttonLabelLoadCenters.TabIndex = 8;
            this.buttonLabelLoadCenters.Text = "Label Load Centers";
            this.buttonLabelLoadCenters.UseVisualStyleBackColor = true;
            this.buttonLabelLoadCenters.Click += new System.EventHandler(this.buttonLabelLoadCenters_Click);
            // 
            // dataGridViewLoadCenter
            // 
            this.dataGridViewLoadCenter.AllowUserToOrderColumns = true;
            this.dataGridViewLoadCenter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.dataGridViewLoadCenter.AutoGenerateColumns = false;
            this.dataGridViewLoadCenter.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewLoadCenter.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.loadCenterElementId,
            this.loadCenterNumber,
            this.loadCenterEasting,
            this.loadCenterNorthing,
            this.loadCenterAlignment,
            this.loadCenterStation,
            this.loadCenterOffset,
            this.loadCenterLatitude,
            this.loadCenterLongitude,
            this.loadCenterPayItemNumber});
            this.dataGridViewLoadCenter.ContextMenuStrip = this.contextMenuStripForLoadCenterDatagrid;
            this.dataGridViewLoadCenter.DataSource = this.loadCenterDataObjectBindingSource;
            this.dataGridViewLoadCenter.Location = new System.Drawing.Point(7, 20);
            this.dataGridViewLoadCenter.Name = "dataGridViewLoadCenter";
            this.dataGridViewLoadCenter.Size = new System.Drawing.Size(738, 256);
            this.dataGridViewLoadCenter.TabIndex = 0;
            this.dataGridViewLoadCenter.CellMouseDoubleClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewLoadCenter_CellMouseDoubleClick);
            this.dataGridViewLoadCenter.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLoadCenter_CellMouseEnter);
            this.dataGridViewLoadCenter.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLoadCenter_CellMouseLeave);
            this.dataGridViewLoadCenter.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLoadCenter_CellValueChanged);
            this.dataGridViewLoadCenter.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewLoadCenter_ColumnHeaderMouseClick);
            // 
            // loadCenterElementId
            // 
            this.loadCenterElementId.DataPropertyName = "elementId";
            this.loadCenterElementId.HeaderText = "Element ID";
            this.loadCenterElementId.Name = "loadCenterElementId";
            this.loadCenterElementId.ReadOnly = true;
            this.loadCenterElementId.Visible = false;
            // 
            // loadCenterNumber
            // 
            this.loadCenterNumber.DataPropertyName = "loadCenterNumber";
            this.loadCenterNumber.HeaderText = "Load Center No.";
            this.loadCenterNumber.Name = "loadCenterNumber";
            // 
            // loadCenterEasting
            // 
            this.loadCenterEasting.DataPropertyName = "easting";
            this.loadCenterEasting.HeaderText = "Easting";
            this.loadCenterEasting.Name = "loadCenterEasting";
            this.loadCenterEasting.ReadOnly = true;
            // 
            // loadCenterNorthing
            // 
            this.loadCenterNorthing.DataPropertyName = "northing";
            this.loadCenterNorthing.HeaderText = "Northing";
            this.loadCenterNorthing.Name = "loadCenterNorthing";
            this.loadCenterNorthing.ReadOnly = true;
            // 
            // loadCenterAlignment
            // 
            this.loadCenterAlignment.DataPropertyName = "alignment";
            this.loadCenterAlignment.HeaderText = "Baseline";
            this.loadCenterAlignment.Name = "loadCenterAlignment";
            this.loadCenterAlignment.ReadOnly = true;
            // 
            // loadCenterStation
            // 
            this.loadCenterStation.DataPropertyName = "station";
            this.loadCenterStation.HeaderText = "Station";
            this.loadCenterStation.Name = "loadCenterStation";
            this.loadCenterStation.ReadOnly = true;
            // 
            // loadCenterOffset
            // 
            this.loadCenterOffset.DataPropertyName = "offset";
            this.loadCenterOffset.HeaderText = "Offset";
            this.loadCenterOffset.Name = "loadCenterOffset";
            this.loadCenterOffset.ReadOnly = true;
            // 
            // loadCenterLatitude
            // 
            this.loadCenterLatitude.DataPropertyName = "latitude";
            this.loadCenterLatitude.HeaderText = "Latitude";
            this.loadCenterLatitude.Name = "loadCenterLatitude";
            this.loadCenterLatitude.ReadOnly = true;
            this.loadCenterLatitude.Visible = false;
            // 
            // loadCenterLongitude
            // 
            this.loadCenterLongitude.DataPropertyName = "longitude";
            this.loadCenterLongitude.HeaderText = "Longitude";
            this.loadCenterLongitude.Name = "loadCenterLongitude";
            this.loadCenterLongitude.ReadOnly = true;
            this.loadCenterLongitude.Visible = false;
            // 
            // loadCenterPayItemNumber
            // 
            this.loadCenterPayItemNumber.DataPropertyName = "payItemNumber";
            this.loadCenterPayItemNumber.HeaderText = "Pay Item";
            this.loadCenterPayItemNumber.Name = "loadCenterPayItemNumber";
            // 
            // loadCenterDataObjectBindingSource
            // 
            this.loadCenterDataObjectBindingSource.DataSource = typeof(LightPoleData.LoadCenterDataObject);
            // 
            // buttonProcessLoadCenters
            // 
            this.buttonProcessLoadCenters.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonProcessLoadCenters.Enabled = false;
            this.buttonProcessLoadCenters.Location = new System.Drawing.Point(7, 282);
            this.buttonProcessLoadCenters.Name = "buttonProcessLoadCenters";
            this.buttonProcessLoadCenters.Size = new System.Drawing.Size(157, 23);
            this.buttonProcessLoadCenters.TabIndex = 5;
            this.buttonProcessLoadCenters.Text = "Process/Save Load Centers";
            this.buttonProcessLoadCenters.UseVisualStyleBackColor = true;
            this.buttonProcessLoadCenters.Click += new System.EventHandler(this.buttonProcessLoadCenters_Click);
            // 
            // buttonCreateLoadCenterReport
            // 
            this.buttonCreateLoadCenterReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCreateLoadCenterReport.Location = new System.Drawing.Point(333, 282);
            this.buttonCreateLoadCenterReport.Name = "buttonCreateLoadCenterReport";
            this.buttonCreateLoadCenterReport.Size = new System.Drawing.Size(157, 23);
            this.buttonCreateLoadCenterReport.TabIndex = 7;
            this.buttonCreateLoadCenterReport.Text = "Create Load Center Report";
            this.buttonCreateLoadCenterReport.UseVisualStyleBackColor = true;
            this.buttonCreateLoadCenterReport.Click += new System.EventHandler(this.buttonCreateLoadCenterReport_Click);
            // 
            // bulkToolStripMenuItem
            // 
            this.bulkToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.updatePropertiesToolStripMenuItem,
            this.renumberLightPolesToolStripMenuItem});
            this.bulkToolStripMenuItem.Name = "bulkToolStripMenuItem";
            this.bulkToolStripMenuItem.Size = new System.Drawing.Size(77, 20);
            this.bulkToolStripMenuItem.Text = "Light Poles";
            // 
            // updatePropertiesToolStripMenuItem
            // 
            this.updatePropertiesToolStripMenuItem.Name = "updatePropertiesToolStripMenuItem";
            this.updatePropertiesToolStripMenuItem.Size = new System.Drawing.Size(224, 22);
            this.updatePropertiesToolStripMenuItem.Text = "Update Light Pole Properties";
            this.updatePropertiesToolStripMenuItem.Click += new System.EventHandler(this.updatePropertiesToolStripMenuItem_Click);
            // 
            // renumberLightPolesToolStripMenuItem
            // 
            this.renumberLightPolesToolStripMenuItem.Name = "renumberLightPolesToolStripMenuItem";
            this.renumberLightPolesToolStripMenuItem.Size = new System.Drawing.Size(224, 22);
            this.renumberLightPolesToolStripMenuItem.Text = "Renumber Light Poles";
            this.renumberLightPolesToolStripMenuItem.Click += new System.EventHandler(this.renumberLightPolesToolStripMenuItem_Click);
            // 
            // loadCenterToolStripMenuItem
            // 
            this.loadCenterToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.changeLoadCenterNumbersToolStripMenuItem});
            this.loadCenterToolStripMenuItem.Name = "loadCenterToolStripMenuItem";
            this.loadCenterToolStripMenuItem.Size = new System.Drawing.Size(83, 20);
            this.loadCenterToolStripMenuItem.Text = "Load Center";
            // 
            // changeLoadCenterNumbersToolStripMenuItem
            // 
            this.changeLoadCenterNumbersToolStripMenuItem.Name = "changeLoadCenterNumbersToolStripMenuItem";
            this.changeLoadCenterNumbersToolStripMenuItem.Size = new System.Drawing.Size(201, 22);
            this.changeLoadCenterNumbersToolStripMenuItem.Text = "Renumber Load Centers";
            this.changeLoadCenterNumbersToolStripMenuItem.Click += new System.EventHandler(this.changeLoadCenterNumbersToolStripMenuItem_Click);
            // 
            // menuStripMainForm
            // 
            this.menuStripMainForm.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.bulkToolStripMenuItem,
            this.loadCenterToolStripMenuItem});
            this.menuStripMainForm.Location = new System.Drawing.Point(0, 0);
            this.menuStripMainForm.Name = "menuStripMainForm";
            this.menuStripMainForm.Size = new System.Drawing.Size(1396, 24);
            this.menuStripMainForm.TabIndex = 4;
            this.menuStripMainForm.Text = "menuStrip1";
            // 
            // elementIdDataGridViewTextBoxColumn
            // 
            this.elementIdDataGridViewTextBoxColumn.DataPropertyName = "elementId";
            this.elementIdDataGridViewTextBoxColumn.HeaderText = "Element ID";
            this.elementIdDataGridViewTextBoxColumn.Name = "elementIdDataGridViewTextBoxColumn";
            this.elementIdDataGridViewTextBoxColumn.ReadOnly = true;
            this.elementIdDataGridViewTextBoxColumn.Visible = false;
            // 
            // poleNumberDataGridViewTextBoxColumn
            // 
            this.poleNumberDataGridViewTextBoxColumn.DataPropertyName = "poleNumber";
            this.poleNumberDataGridViewTextBoxColumn.HeaderText = "Pole No.";
            this.poleNumberDataGridViewTextBoxColumn.Name = "poleNumberDataGridViewTextBoxColumn";
            this.poleNumberDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            // 
            // eastingDataGridViewTextBoxColumn
            // 
            this.eastingDataGridViewTextBoxColumn.DataPropertyName = "easting";
            this.eastingDataGridViewTextBoxColumn.HeaderText = "Easting";
            this.eastingDataGridViewTextBoxColumn.Name = "eastingDataGridViewTextBoxColumn";
            this.eastingDataGridViewTextBoxColumn.ReadOnly = true;
            this.eastingDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            // 
            // northingDataGridViewTextBoxColumn
            // 
            this.northingDataGridViewTextBoxColumn.DataPropertyName = "northing";
            this.northingDataGridViewTextBoxColumn.HeaderText = "Northing";
            this.northingDataGridViewTextBoxColumn.Name = "northingDataGridViewTextBoxColumn";
            this.northingDataGridViewTextBoxColumn.ReadOnly = true;
            this.northingDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            // 
            // alignmentDataGridViewTextBoxColumn
            // 
            this.alignmentDataGridViewTextBoxColumn.DataPropertyName = "alignment";
            this.alignmentDataGridViewTextBoxColumn.HeaderText = "Baseline";
            this.alignmentDataGridViewTextBoxColumn.Name = "alignmentDataGridViewTextBoxColumn";
            // 
            // stationDataGridViewTextBoxColumn
            // 
            this.stationDataGridViewTextBoxColumn.DataPropertyName = "station";
            this.stationDataGridViewTextBoxColumn.HeaderText = "Station";
            this.stationDataGridViewTextBoxColumn.Name = "stationDataGridViewTextBoxColumn";
            this.stationDataGridViewTextBoxColumn.ReadOnly = true;
            // 
            // offsetDataGridViewTextBoxColumn
            // 
            this.offsetDataGridViewTextBoxColumn.DataPropertyName = "offset";
            this.offsetDataGridViewTextBoxColumn.HeaderText = "Offset";
            this.offsetDataGridViewTextBoxColumn.Name = "offsetDataGridViewTextBoxColumn";
            this.offsetDataGridViewTextBoxColumn.ReadOnly = true;
            // 
            // foundationTypeDataGridViewTextBoxColumn
            // 
            this.foundationTypeDataGridViewTextBoxColumn.DataPropertyName = "foundationType";
            this.foundationTypeDataGridViewTextBoxColumn.HeaderText = "Foundation";
            this.foundationTypeDataGridViewTextBoxColumn.Name = "foundationTypeDataGridViewTextBoxColumn";
            // 
            // armLengthDataGridViewTextBoxColumn
            // 
            this.armLengthDataGridViewTextBoxColumn.DataPropertyName = "armLength";
            this.armLengthDataGridViewTextBoxColumn.HeaderText = "Arm Length";
            this.armLengthDataGridViewTextBoxColumn.Name = "armLengthDataGridViewTextBoxColumn";
            // 
            // armRise
            // 
            this.armRise.DataPropertyName = "armRise";
            this.armRise.HeaderText = "Arm Rise";
            this.armRise.Name = "armRise";
            // 
            // luminaireMountingHeightDataGridViewTextBoxColumn
            // 
            this.luminaireMountingHeightDataGridViewTextBoxColumn.DataPropertyName = "luminaireMountingHeight";
            this.luminaireMountingHeightDataGridViewTextBoxColumn.HeaderText = "Mount Height";
            this.luminaireMountingHeightDataGridViewTextBoxColumn.Name = "luminaireMountingHeightDataGridViewTextBoxColumn";
            // 
            // luminaireAngle
            // 
            this.luminaireAngle.DataPropertyName = "luminaireAngle";
            this.luminaireAngle.HeaderText = "Luminaire Angle (deg)";
            this.luminaireAngle.Name = "luminaireAngle";
            // 
            // numberOfLuminairesDataGridViewTextBoxColumn
            // 
            this.numberOfLuminairesDataGridViewTextBoxColumn.DataPropertyName = "numberOfLuminaires";
            this.numberOfLuminairesDataGridViewTextBoxColumn.HeaderText = "Qty Luminaires";
            this.numberOfLuminairesDataGridViewTextBoxColumn.Name = "numberOfLuminairesDataGridViewTextBoxColumn";
            // 
            // luminaireTypeDataGridViewTextBoxColumn
            // 
            this.luminaireTypeDataGridViewTextBoxColumn.DataPropertyName = "luminaireType";
            this.luminaireTypeDataGridViewTextBoxColumn.HeaderText = "Luminaire Type";
            this.luminaireTypeDataGridViewTextBoxColumn.Name = "luminaireTypeDataGridViewTextBoxColumn";
            this.luminaireTypeDataGridViewTextBoxColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            // 
            // luminaireMakeModelDataGridViewTextBoxColumn
            // 
            this.luminaireMakeModelDataGridViewTextBoxColumn.DataPropertyName = "luminaireMakeModel";
            this.luminaireMakeModelDataGridViewTextBoxColumn.HeaderText = "Make\\Model";
            this.luminaireMakeModelDataGridViewTextBoxColumn.Name = "luminaireMakeModelDataGridViewTextBoxColumn";
            // 
            // luminaireLumensDataGridViewTextBoxColumn
            // 
            this.luminaireLumensDataGridViewTextBoxColumn.DataPropertyName = "luminaireLumens";
            this.luminaireLumensDataGridViewTextBoxColumn.HeaderText = "Lumens";
            this.luminaireLumensDataGridViewTextBoxColumn.Name = "luminaireLumensDataGridViewTextBoxColumn";
            // 
            // luminaireIESDistributionTypeDataGridViewTextBoxColumn
            // 
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.DataPropertyName = "luminaireIESDistributionType";
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.HeaderText = "IES Distribution Type";
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.Name = "luminaireIESDistributionTypeDataGridViewTextBoxColumn";
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            // 
            // luminaireCCTDataGridViewTextBoxColumn
            // 
            this.luminaireCCTDataGridViewTextBoxColumn.DataPropertyName = "luminaireCCT";
            this.luminaireCCTDataGridViewTextBoxColumn.HeaderText = "CCT(K)";
            this.luminaireCCTDataGridViewTextBoxColumn.Name = "luminaireCCTDataGridViewTextBoxColumn";
            // 
            // luminaireTiltDataGridViewTextBoxColumn
            // 
            this.luminaireTiltDataGridViewTextBoxColumn.DataPropertyName = "luminaireTilt";
            this.luminaireTiltDataGridViewTextBoxColumn.HeaderText = "Tilt (deg)";
            this.luminaireTiltDataGridViewTextBoxColumn.Name = "luminaireTiltDataGridViewTextBoxColumn";
            // 
            // luminaireWattageDataGridViewTextBoxColumn
            // 
            this.luminaireWattageDataGridViewTextBoxColumn.DataPropertyName = "luminaireWattage";
            this.luminaireWattageDataGridViewTextBoxColumn.HeaderText = "Luminaire Watts";
            this.luminaireWattageDataGridViewTextBoxColumn.Name = "luminaireWattageDataGridViewTextBoxColumn";
            // 
            // luminaireVoltageDataGridViewTextBoxColumn
            // 
            this.luminaireVoltageDataGridViewTextBoxColumn.DataPropertyName = "luminaireVoltage";
            this.luminaireVoltageDataGridViewTextBoxColumn.HeaderText = "Luminaire Volts";
            this.luminaireVoltageDataGridViewTextBoxColumn.Name = "luminaireVoltageDataGridViewTextBoxColumn";
            // 
            // loadCenterNumberDataGridViewTextBoxColumn
            // 
            this.loadCenterNumberDataGridViewTextBoxColumn.DataPropertyName = "loadCenterNumber";
            this.loadCenterNumberDataGridViewTextBoxColumn.HeaderText = "Load Center No.";
            this.loadCenterNumberDataGridViewTextBoxColumn.Name = "loadCenterNumberDataGridViewTextBoxColumn";
            // 
            // circuitNumberDataGridViewTextBoxColumn
            // 
            this.circuitNumberDataGridViewTextBoxColumn.DataPropertyName = "circuitNumber";
            this.circuitNumberDataGridViewTextBoxColumn.HeaderText = "Circuit No.";
            this.circuitNumberDataGridViewTextBoxColumn.Name = "circuitNumberDataGridViewTextBoxColumn";
            // 
            // maintainingAgencyDataGridViewTextBoxColumn
            // 
            this.maintainingAgencyDataGridViewTextBoxColumn.DataPropertyName = "maintainingAgency";
            this.maintainingAgencyDataGridViewTextBoxColumn.HeaderText = "Maintaining Agency";
            this.maintainingAgencyDataGridViewTextBoxColumn.Name = "maintainingAgencyDataGridViewTextBoxColumn";
            // 
            // payItemNumber
            // 
            this.payItemNumber.DataPropertyName = "payItemNumber";
            this.payItemNumber.HeaderText = "Pay Item";
            this.payItemNumber.Name = "payItemNumber";
            this.payItemNumber.ReadOnly = true;
            // 
            // poleOwnerDataGridViewTextBoxColumn
            // 
            this.poleOwnerDataGridViewTextBoxColumn.DataPropertyName = "poleOwner";
            this.poleOwnerDataGridViewTextBoxColumn.HeaderText = "Pole Owner";
            this.poleOwnerDataGridViewTextBoxColumn.Name = "poleOwnerDataGridViewTextBoxColumn";
            this.poleOwnerDataGridViewTextBoxColumn.Visible = false;
            // 
            // poleTypeDataGridViewTextBoxColumn
            // 
            this.poleTypeDataGridViewTextBoxColumn.DataPropertyName = "poleType";
            this.poleTypeDataGridViewTextBoxColumn.HeaderText = "Pole Type";
            this.poleTypeDataGridViewTextBoxColumn.Name = "poleTypeDataGridViewTextBoxColumn";
            this.poleTypeDataGridViewTextBoxColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.poleTypeDataGridViewTextBoxColumn.Visible = false;
            // 
            // latitudeDataGridViewTextBoxColumn
            // 
            this.latitudeDataGridViewTextBoxColumn.DataPropertyName = "latitude";
            this.latitudeDataGridViewTextBoxColumn.HeaderText = "Latitude";
            this.latitudeDataGridViewTextBoxColumn.Name = "latitudeDataGridViewTextBoxColumn";
            this.latitudeDataGridViewTextBoxColumn.ReadOnly = true;
            this.latitudeDataGridViewTextBoxColumn.Visible = false;
            // 
            // longitudeDataGridViewTextBoxColumn
            // 
            this.longitudeDataGridViewTextBoxColumn.DataPropertyName = "longitude";
            this.longitudeDataGridViewTextBoxColumn.HeaderText = "Longitude";
            this.longitudeDataGridViewTextBoxColumn.Name = "longitudeDataGridViewTextBoxColumn";
            this.longitudeDataGridViewTextBoxColumn.ReadOnly = true;
            this.longitudeDataGridViewTextBoxColumn.Visible = false;
            // 
            // FormPoleData
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1396, 818);
            this.Controls.Add(this.menuStripMainForm);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.MainMenuStrip = this.menuStripMainForm;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1412, 809);
            this.Name = "FormPoleData";
            this.ShowIcon = false;
            this.Text = "Pole Manager";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormPoleData_FormClosing);
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewLightPoleData)).EndInit();
            this.contextMenuStripForLightPolesDataGrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.lightPoleDataObjectBindingSource)).EndInit();
            this.contextMenuStripForLoadCenterDatagrid.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewLoadCenter)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.loadCenterDataObjectBindingSource)).EndInit();
            this.menuStripMainForm.ResumeLayout(false);
            this.menuStripMainForm.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBox1;
        public System.Windows.Forms.DataGridView dataGridViewLightPoleData;
        public System.Windows.Forms.BindingSource lightPoleDataObjectBindingSource;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.BindingSource loadCenterDataObjectBindingSource;
        public System.Windows.Forms.DataGridView dataGridViewLoadCenter;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripForLightPolesDataGrid;
        private System.Windows.Forms.Button buttonProcessLightPoles;
        private System.Windows.Forms.Button buttonProcessLoadCenters;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterElementId;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterEasting;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterNorthing;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterAlignment;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterStation;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterOffset;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterLatitude;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterLongitude;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterPayItemNumber;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripForLoadCenterDatagrid;
        private System.Windows.Forms.ToolStripMenuItem bulkToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem updatePropertiesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem renumberLightPolesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadCenterToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem changeLoadCenterNumbersToolStripMenuItem;
        private System.Windows.Forms.MenuStrip menuStripMainForm;
        private System.Windows.Forms.ToolStripMenuItem renumberLoadCentersToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem updateLightPolePropertiesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem renumberLightPolesToolStripMenuItem1;
        private System.Windows.Forms.Button buttonCreateLightPoleReport;
        private System.Windows.Forms.Button buttonCreateLoadCenterReport;
        private System.Windows.Forms.Button buttonLabelLightPoles;
        private System.Windows.Forms.Button buttonLabelLoadCenters;
        private System.Windows.Forms.DataGridViewTextBoxColumn elementIdDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn poleNumberDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn eastingDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn northingDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn alignmentDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn stationDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn offsetDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn foundationTypeDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn armLengthDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn armRise;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireMountingHeightDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireAngle;
        private System.Windows.Forms.DataGridViewTextBoxColumn numberOfLuminairesDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireTypeDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireMakeModelDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireLumensDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireIESDistributionTypeDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireCCTDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireTiltDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireWattageDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireVoltageDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterNumberDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn circuitNumberDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn maintainingAgencyDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn payItemNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn poleOwnerDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn poleTypeDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn latitudeDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn longitudeDataGridViewTextBoxColumn;
    }
}

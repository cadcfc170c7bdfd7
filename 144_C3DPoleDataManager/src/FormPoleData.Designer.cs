namespace C3DPoleDataManager
{
    partial class FormPoleData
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
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.dataGridViewLightPoleData = new System.Windows.Forms.DataGridView();
            this.objectidDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.poleNumberDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.eastingDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.northingDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.alignmentDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.stationDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.offsetDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.foundationTypeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.armLengthDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.armRiseDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.luminaireMountingHeightDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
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
            this.payItemNumberDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.poleOwnerDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.poleTypeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.latitudeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.longitudeDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.contextMenuStripForLightPolesDataGrid = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.toolStripMenuItemUpdateLightPoleData = new System.Windows.Forms.ToolStripMenuItem();
            this.renumberLightPolesToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.lightPoleDataObjectBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.buttonProcessLightPoles = new System.Windows.Forms.Button();
            this.buttonCreateLightPoleReport = new System.Windows.Forms.Button();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.dataGridViewLoadCenter = new System.Windows.Forms.DataGridView();
            this.strDBObjectIdDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.loadCenterNumberDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.eastingDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.northingDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.alignmentDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.stationDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.offsetDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.payItemNumberDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.latitudeDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.longitudeDataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.contextMenuStripForLoadCenterDatagrid = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.renumberLoadCentersToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.loadCenterDataObjectBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.buttonProcessLoadCenters = new System.Windows.Forms.Button();
            this.buttonCreateLoadCenterReport = new System.Windows.Forms.Button();
            this.menuStripMainForm = new System.Windows.Forms.MenuStrip();
            this.lightPolesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.updateLightPolePropertiesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.renumberLightPolesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadCenterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.renumberLoadCentersToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewLightPoleData)).BeginInit();
            this.contextMenuStripForLightPolesDataGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.lightPoleDataObjectBindingSource)).BeginInit();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewLoadCenter)).BeginInit();
            this.contextMenuStripForLoadCenterDatagrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.loadCenterDataObjectBindingSource)).BeginInit();
            this.menuStripMainForm.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.dataGridViewLightPoleData);
            this.groupBox1.Controls.Add(this.buttonProcessLightPoles);
            this.groupBox1.Controls.Add(this.buttonCreateLightPoleReport);
            this.groupBox1.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold);
            this.groupBox1.Location = new System.Drawing.Point(16, 42);
            this.groupBox1.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Padding = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.groupBox1.Size = new System.Drawing.Size(1829, 700);
            this.groupBox1.TabIndex = 1;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Light Pole Data";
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
            this.objectidDataGridViewTextBoxColumn,
            this.poleNumberDataGridViewTextBoxColumn,
            this.eastingDataGridViewTextBoxColumn,
            this.northingDataGridViewTextBoxColumn,
            this.alignmentDataGridViewTextBoxColumn,
            this.stationDataGridViewTextBoxColumn,
            this.offsetDataGridViewTextBoxColumn,
            this.foundationTypeDataGridViewTextBoxColumn,
            this.armLengthDataGridViewTextBoxColumn,
            this.armRiseDataGridViewTextBoxColumn,
            this.luminaireMountingHeightDataGridViewTextBoxColumn,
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
            this.payItemNumberDataGridViewTextBoxColumn,
            this.poleOwnerDataGridViewTextBoxColumn,
            this.poleTypeDataGridViewTextBoxColumn,
            this.latitudeDataGridViewTextBoxColumn,
            this.longitudeDataGridViewTextBoxColumn});
            this.dataGridViewLightPoleData.ContextMenuStrip = this.contextMenuStripForLightPolesDataGrid;
            this.dataGridViewLightPoleData.DataSource = this.lightPoleDataObjectBindingSource;
            this.dataGridViewLightPoleData.Location = new System.Drawing.Point(8, 29);
            this.dataGridViewLightPoleData.Margin = new System.Windows.Forms.Padding(1, 2, 1, 2);
            this.dataGridViewLightPoleData.Name = "dataGridViewLightPoleData";
            this.dataGridViewLightPoleData.RowHeadersWidth = 51;
            this.dataGridViewLightPoleData.Size = new System.Drawing.Size(1813, 611);
            this.dataGridViewLightPoleData.TabIndex = 0;
            this.dataGridViewLightPoleData.CellMouseDoubleClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewLightPoleData_CellMouseDoubleClick);
            this.dataGridViewLightPoleData.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLightPoleData_CellMouseEnter);
            this.dataGridViewLightPoleData.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLightPoleData_CellValueChanged);
            this.dataGridViewLightPoleData.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewLightPoleData_ColumnHeaderMouseClick);
            // 
            // objectidDataGridViewTextBoxColumn
            // 
            this.objectidDataGridViewTextBoxColumn.DataPropertyName = "strDBObjectId";
            this.objectidDataGridViewTextBoxColumn.HeaderText = "ObjectID";
            this.objectidDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.objectidDataGridViewTextBoxColumn.Name = "objectidDataGridViewTextBoxColumn";
            this.objectidDataGridViewTextBoxColumn.Visible = false;
            // 
            // poleNumberDataGridViewTextBoxColumn
            // 
            this.poleNumberDataGridViewTextBoxColumn.DataPropertyName = "poleNumber";
            this.poleNumberDataGridViewTextBoxColumn.HeaderText = "Pole No.";
            this.poleNumberDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.poleNumberDataGridViewTextBoxColumn.Name = "poleNumberDataGridViewTextBoxColumn";
            // 
            // eastingDataGridViewTextBoxColumn
            // 
            this.eastingDataGridViewTextBoxColumn.DataPropertyName = "easting";
            this.eastingDataGridViewTextBoxColumn.HeaderText = "Easting";
            this.eastingDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.eastingDataGridViewTextBoxColumn.Name = "eastingDataGridViewTextBoxColumn";
            // 
            // northingDataGridViewTextBoxColumn
            // 
            this.northingDataGridViewTextBoxColumn.DataPropertyName = "northing";
            this.northingDataGridViewTextBoxColumn.HeaderText = "Northing";
            this.northingDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.northingDataGridViewTextBoxColumn.Name = "northingDataGridViewTextBoxColumn";
            // 
            // alignmentDataGridViewTextBoxColumn
            // 
            this.alignmentDataGridViewTextBoxColumn.DataPropertyName = "alignment";
            this.alignmentDataGridViewTextBoxColumn.HeaderText = "Baseline";
            this.alignmentDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.alignmentDataGridViewTextBoxColumn.Name = "alignmentDataGridViewTextBoxColumn";
            // 
            // stationDataGridViewTextBoxColumn
            // 
            this.stationDataGridViewTextBoxColumn.DataPropertyName = "station";
            this.stationDataGridViewTextBoxColumn.HeaderText = "Station";
            this.stationDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.stationDataGridViewTextBoxColumn.Name = "stationDataGridViewTextBoxColumn";
            // 
            // offsetDataGridViewTextBoxColumn
            // 
            this.offsetDataGridViewTextBoxColumn.DataPropertyName = "offset";
            this.offsetDataGridViewTextBoxColumn.HeaderText = "Offset";
            this.offsetDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.offsetDataGridViewTextBoxColumn.Name = "offsetDataGridViewTextBoxColumn";
            // 
            // foundationTypeDataGridViewTextBoxColumn
            // 
            this.foundationTypeDataGridViewTextBoxColumn.DataPropertyName = "foundationType";
            this.foundationTypeDataGridViewTextBoxColumn.HeaderText = "Foundation";
            this.foundationTypeDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.foundationTypeDataGridViewTextBoxColumn.Name = "foundationTypeDataGridViewTextBoxColumn";
            // 
            // armLengthDataGridViewTextBoxColumn
            // 
            this.armLengthDataGridViewTextBoxColumn.DataPropertyName = "armLength";
            this.armLengthDataGridViewTextBoxColumn.HeaderText = "Arm Length";
            this.armLengthDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.armLengthDataGridViewTextBoxColumn.Name = "armLengthDataGridViewTextBoxColumn";
            // 
            // armRiseDataGridViewTextBoxColumn
            // 
            this.armRiseDataGridViewTextBoxColumn.DataPropertyName = "armRise";
            this.armRiseDataGridViewTextBoxColumn.HeaderText = "Arm Rise";
            this.armRiseDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.armRiseDataGridViewTextBoxColumn.Name = "armRiseDataGridViewTextBoxColumn";
            // 
            // luminaireMountingHeightDataGridViewTextBoxColumn
            // 
            this.luminaireMountingHeightDataGridViewTextBoxColumn.DataPropertyName = "luminaireMountingHeight";
            this.luminaireMountingHeightDataGridViewTextBoxColumn.HeaderText = "Mount Height";
            this.luminaireMountingHeightDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.luminaireMountingHeightDataGridViewTextBoxColumn.Name = "luminaireMountingHeightDataGridViewTextBoxColumn";
            // 
            // numberOfLuminairesDataGridViewTextBoxColumn
            // 
            this.numberOfLuminairesDataGridViewTextBoxColumn.DataPropertyName = "numberOfLuminaires";
            this.numberOfLuminairesDataGridViewTextBoxColumn.HeaderText = "Qty Luminaires";
            this.numberOfLuminairesDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.numberOfLuminairesDataGridViewTextBoxColumn.Name = "numberOfLuminairesDataGridViewTextBoxColumn";
            // 
            // luminaireTypeDataGridViewTextBoxColumn
            // 
            this.luminaireTypeDataGridViewTextBoxColumn.DataPropertyName = "luminaireType";
            this.luminaireTypeDataGridViewTextBoxColumn.HeaderText = "Luminaire Type";
            this.luminaireTypeDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.luminaireTypeDataGridViewTextBoxColumn.Name = "luminaireTypeDataGridViewTextBoxColumn";
            // 
            // luminaireMakeModelDataGridViewTextBoxColumn
            // 
            this.luminaireMakeModelDataGridViewTextBoxColumn.DataPropertyName = "luminaireMakeModel";
            this.luminaireMakeModelDataGridViewTextBoxColumn.HeaderText = "Make\\ Model";
            this.luminaireMakeModelDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.luminaireMakeModelDataGridViewTextBoxColumn.Name = "luminaireMakeModelDataGridViewTextBoxColumn";
            // 
            // luminaireLumensDataGridViewTextBoxColumn
            // 
            this.luminaireLumensDataGridViewTextBoxColumn.DataPropertyName = "luminaireLumens";
            this.luminaireLumensDataGridViewTextBoxColumn.HeaderText = "Lumens";
            this.luminaireLumensDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.luminaireLumensDataGridViewTextBoxColumn.Name = "luminaireLumensDataGridViewTextBoxColumn";
            // 
            // luminaireIESDistributionTypeDataGridViewTextBoxColumn
            // 
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.DataPropertyName = "luminaireIESDistributionType";
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.HeaderText = "IES Distribution Type";
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.Name = "luminaireIESDistributionTypeDataGridViewTextBoxColumn";
            // 
            // luminaireCCTDataGridViewTextBoxColumn
            // 
            this.luminaireCCTDataGridViewTextBoxColumn.DataPropertyName = "luminaireCCT";
            this.luminaireCCTDataGridViewTextBoxColumn.HeaderText = "CCT (K)";
            this.luminaireCCTDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.luminaireCCTDataGridViewTextBoxColumn.Name = "luminaireCCTDataGridViewTextBoxColumn";
            // 
            // luminaireTiltDataGridViewTextBoxColumn
            // 
            this.luminaireTiltDataGridViewTextBoxColumn.DataPropertyName = "luminaireTilt";
            this.luminaireTiltDataGridViewTextBoxColumn.HeaderText = "Tilt (deg)";
            this.luminaireTiltDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.luminaireTiltDataGridViewTextBoxColumn.Name = "luminaireTiltDataGridViewTextBoxColumn";
            // 
            // luminaireWattageDataGridViewTextBoxColumn
            // 
            this.luminaireWattageDataGridViewTextBoxColumn.DataPropertyName = "luminaireWattage";
            this.luminaireWattageDataGridViewTextBoxColumn.HeaderText = "Luminaire Watts";
            this.luminaireWattageDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.luminaireWattageDataGridViewTextBoxColumn.Name = "luminaireWattageDataGridViewTextBoxColumn";
            // 
            // luminaireVoltageDataGridViewTextBoxColumn
            // 
            this.luminaireVoltageDataGridViewTextBoxColumn.DataPropertyName = "luminaireVoltage";
            this.luminaireVoltageDataGridViewTextBoxColumn.HeaderText = "Luminaire Volts";
            this.luminaireVoltageDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.luminaireVoltageDataGridViewTextBoxColumn.Name = "luminaireVoltageDataGridViewTextBoxColumn";
            // 
            // loadCenterNumberDataGridViewTextBoxColumn
            // 
            this.loadCenterNumberDataGridViewTextBoxColumn.DataPropertyName = "loadCenterNumber";
            this.loadCenterNumberDataGridViewTextBoxColumn.HeaderText = "Load Center No.";
            this.loadCenterNumberDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.loadCenterNumberDataGridViewTextBoxColumn.Name = "loadCenterNumberDataGridViewTextBoxColumn";
            // 
            // circuitNumberDataGridViewTextBoxColumn
            // 
            this.circuitNumberDataGridViewTextBoxColumn.DataPropertyName = "circuitNumber";
            this.circuitNumberDataGridViewTextBoxColumn.HeaderText = "Circuit No.";
            this.circuitNumberDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.circuitNumberDataGridViewTextBoxColumn.Name = "circuitNumberDataGridViewTextBoxColumn";
            // 
            // maintainingAgencyDataGridViewTextBoxColumn
            // 
            this.maintainingAgencyDataGridViewTextBoxColumn.DataPropertyName = "maintainingAgency";
            this.maintainingAgencyDataGridViewTextBoxColumn.HeaderText = "Maintaining Agency";
            this.maintainingAgencyDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.maintainingAgencyDataGridViewTextBoxColumn.Name = "maintainingAgencyDataGridViewTextBoxColumn";
            // 
            // payItemNumberDataGridViewTextBoxColumn
            // 
            this.payItemNumberDataGridViewTextBoxColumn.DataPropertyName = "payItemNumber";
            this.payItemNumberDataGridViewTextBoxColumn.HeaderText = "Pay Item";
            this.payItemNumberDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.payItemNumberDataGridViewTextBoxColumn.Name = "payItemNumberDataGridViewTextBoxColumn";
            // 
            // poleOwnerDataGridViewTextBoxColumn
            // 
            this.poleOwnerDataGridViewTextBoxColumn.DataPropertyName = "poleOwner";
            this.poleOwnerDataGridViewTextBoxColumn.HeaderText = "poleOwner";
            this.poleOwnerDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.poleOwnerDataGridViewTextBoxColumn.Name = "poleOwnerDataGridViewTextBoxColumn";
            this.poleOwnerDataGridViewTextBoxColumn.Visible = false;
            // 
            // poleTypeDataGridViewTextBoxColumn
            // 
            this.poleTypeDataGridViewTextBoxColumn.DataPropertyName = "poleType";
            this.poleTypeDataGridViewTextBoxColumn.HeaderText = "poleType";
            this.poleTypeDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.poleTypeDataGridViewTextBoxColumn.Name = "poleTypeDataGridViewTextBoxColumn";
            this.poleTypeDataGridViewTextBoxColumn.Visible = false;
            // 
            // latitudeDataGridViewTextBoxColumn
            // 
            this.latitudeDataGridViewTextBoxColumn.DataPropertyName = "latitude";
            this.latitudeDataGridViewTextBoxColumn.HeaderText = "latitude";
            this.latitudeDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.latitudeDataGridViewTextBoxColumn.Name = "latitudeDataGridViewTextBoxColumn";
            this.latitudeDataGridViewTextBoxColumn.Visible = false;
            // 
            // longitudeDataGridViewTextBoxColumn
            // 
            this.longitudeDataGridViewTextBoxColumn.DataPropertyName = "longitude";
            this.longitudeDataGridViewTextBoxColumn.HeaderText = "longitude";
            this.longitudeDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.longitudeDataGridViewTextBoxColumn.Name = "longitudeDataGridViewTextBoxColumn";
            this.longitudeDataGridViewTextBoxColumn.Visible = false;
            // 
            // contextMenuStripForLightPolesDataGrid
            // 
            this.contextMenuStripForLightPolesDataGrid.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.contextMenuStripForLightPolesDataGrid.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuItemUpdateLightPoleData,
            this.renumberLightPolesToolStripMenuItem1});
            this.contextMenuStripForLightPolesDataGrid.Name = "contextMenuStripForLightPolesDataGrid";
            this.contextMenuStripForLightPolesDataGrid.Size = new System.Drawing.Size(268, 52);
            // 
            // toolStripMenuItemUpdateLightPoleData
            // 
            this.toolStripMenuItemUpdateLightPoleData.Name = "toolStripMenuItemUpdateLightPoleData";
            this.toolStripMenuItemUpdateLightPoleData.Size = new System.Drawing.Size(267, 24);
            this.toolStripMenuItemUpdateLightPoleData.Text = "Update Light Pole Properties";
            this.toolStripMenuItemUpdateLightPoleData.Click += new System.EventHandler(this.toolStripMenuItemUpdateLightPoleData_Click);
            // 
            // renumberLightPolesToolStripMenuItem1
            // 
            this.renumberLightPolesToolStripMenuItem1.Name = "renumberLightPolesToolStripMenuItem1";
            this.renumberLightPolesToolStripMenuItem1.Size = new System.Drawing.Size(267, 24);
            this.renumberLightPolesToolStripMenuItem1.Text = "Renumber Light Poles";
            this.renumberLightPolesToolStripMenuItem1.Click += new System.EventHandler(this.renumberLightPolesToolStripMenuItem1_Click);
            // 
            // lightPoleDataObjectBindingSource
            // 
            this.lightPoleDataObjectBindingSource.DataSource = typeof(C3DLightPoleData.LightPoleDataObject);
            // 
            // buttonProcessLightPoles
            // 
            this.buttonProcessLightPoles.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.buttonProcessLightPoles.Location = new System.Drawing.Point(8, 651);
            this.buttonProcessLightPoles.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.buttonProcessLightPoles.Name = "buttonProcessLightPoles";
            this.buttonProcessLightPoles.Size = new System.Drawing.Size(209, 35);
            this.buttonProcessLightPoles.TabIndex = 3;
            this.buttonProcessLightPoles.Text = "Process/Save Light Poles";
            this.buttonProcessLightPoles.UseVisualStyleBackColor = true;
            this.buttonProcessLightPoles.Click += new System.EventHandler(this.buttonProcessLightPoles_Click);
            // 
            // buttonCreateLightPoleReport
            // 
            this.buttonCreateLightPoleReport.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.buttonCreateLightPoleReport.Location = new System.Drawing.Point(225, 651);
            this.buttonCreateLightPoleReport.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.buttonCreateLightPoleReport.Name = "buttonCreateLightPoleReport";
            this.buttonCreateLightPoleReport.Size = new System.Drawing.Size(209, 35);
            this.buttonCreateLightPoleReport.TabIndex = 5;
            this.buttonCreateLightPoleReport.Text = "Create Light Pole Report";
            this.buttonCreateLightPoleReport.UseVisualStyleBackColor = true;
            this.buttonCreateLightPoleReport.Click += new System.EventHandler(this.buttonCreateLightPoleReport_Click);
            // 
            // groupBox2
            // 
            this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBox2.Controls.Add(this.dataGridViewLoadCenter);
            this.groupBox2.Controls.Add(this.buttonProcessLoadCenters);
            this.groupBox2.Controls.Add(this.buttonCreateLoadCenterReport);
            this.groupBox2.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold);
            this.groupBox2.Location = new System.Drawing.Point(16, 751);
            this.groupBox2.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Padding = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.groupBox2.Size = new System.Drawing.Size(1012, 488);
            this.groupBox2.TabIndex = 2;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Load Center Data";
            // 
            // dataGridViewLoadCenter
            // 
            this.dataGridViewLoadCenter.AutoGenerateColumns = false;
            this.dataGridViewLoadCenter.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridViewLoadCenter.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewLoadCenter.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.strDBObjectIdDataGridViewTextBoxColumn,
            this.loadCenterNumberDataGridViewTextBoxColumn1,
            this.eastingDataGridViewTextBoxColumn1,
            this.northingDataGridViewTextBoxColumn1,
            this.alignmentDataGridViewTextBoxColumn1,
            this.stationDataGridViewTextBoxColumn1,
            this.offsetDataGridViewTextBoxColumn1,
            this.payItemNumberDataGridViewTextBoxColumn1,
            this.latitudeDataGridViewTextBoxColumn1,
            this.longitudeDataGridViewTextBoxColumn1});
            this.dataGridViewLoadCenter.ContextMenuStrip = this.contextMenuStripForLoadCenterDatagrid;
            this.dataGridViewLoadCenter.DataSource = this.loadCenterDataObjectBindingSource;
            this.dataGridViewLoadCenter.Location = new System.Drawing.Point(8, 29);
            this.dataGridViewLoadCenter.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.dataGridViewLoadCenter.Name = "dataGridViewLoadCenter";
            this.dataGridViewLoadCenter.RowHeadersWidth = 51;
            this.dataGridViewLoadCenter.Size = new System.Drawing.Size(988, 406);
            this.dataGridViewLoadCenter.TabIndex = 0;
            this.dataGridViewLoadCenter.CellMouseDoubleClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewLoadCenter_CellMouseDoubleClick);
            this.dataGridViewLoadCenter.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLoadCenter_CellMouseEnter);
            this.dataGridViewLoadCenter.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewLoadCenter_CellValueChanged);
            this.dataGridViewLoadCenter.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewLoadCenter_ColumnHeaderMouseClick);
            // 
            // strDBObjectIdDataGridViewTextBoxColumn
            // 
            this.strDBObjectIdDataGridViewTextBoxColumn.DataPropertyName = "strDBObjectId";
            this.strDBObjectIdDataGridViewTextBoxColumn.HeaderText = "strDBObjectId";
            this.strDBObjectIdDataGridViewTextBoxColumn.MinimumWidth = 6;
            this.strDBObjectIdDataGridViewTextBoxColumn.Name = "strDBObjectIdDataGridViewTextBoxColumn";
            this.strDBObjectIdDataGridViewTextBoxColumn.Visible = false;
            // 
            // loadCenterNumberDataGridViewTextBoxColumn1
            // 
            this.loadCenterNumberDataGridViewTextBoxColumn1.DataPropertyName = "loadCenterNumber";
            this.loadCenterNumberDataGridViewTextBoxColumn1.HeaderText = "Load Center No.";
            this.loadCenterNumberDataGridViewTextBoxColumn1.MinimumWidth = 6;
            this.loadCenterNumberDataGridViewTextBoxColumn1.Name = "loadCenterNumberDataGridViewTextBoxColumn1";
            // 
            // eastingDataGridViewTextBoxColumn1
            // 
            this.eastingDataGridViewTextBoxColumn1.DataPropertyName = "easting";
            this.eastingDataGridViewTextBoxColumn1.HeaderText = "Easting";
            this.eastingDataGridViewTextBoxColumn1.MinimumWidth = 6;
            this.eastingDataGridViewTextBoxColumn1.Name = "eastingDataGridViewTextBoxColumn1";
            // 
            // northingDataGridViewTextBoxColumn1
            // 
            this.northingDataGridViewTextBoxColumn1.DataPropertyName = "northing";
            this.northingDataGridViewTextBoxColumn1.HeaderText = "Northing";
            this.northingDataGridViewTextBoxColumn1.MinimumWidth = 6;
            this.northingDataGridViewTextBoxColumn1.Name = "northingDataGridViewTextBoxColumn1";
            // 
            // alignmentDataGridViewTextBoxColumn1
            // 
            this.alignmentDataGridViewTextBoxColumn1.DataPropertyName = "alignment";
            this.alignmentDataGridViewTextBoxColumn1.HeaderText = "Baseline";
            this.alignmentDataGridViewTextBoxColumn1.MinimumWidth = 6;
            this.alignmentDataGridViewTextBoxColumn1.Name = "alignmentDataGridViewTextBoxColumn1";
            // 
            // stationDataGridViewTextBoxColumn1
            // 
            this.stationDataGridViewTextBoxColumn1.DataPropertyName = "station";
            this.stationDataGridViewTextBoxColumn1.HeaderText = "Station";
            this.stationDataGridViewTextBoxColumn1.MinimumWidth = 6;
            this.stationDataGridViewTextBoxColumn1.Name = "stationDataGridViewTextBoxColumn1";
            // 
            // offsetDataGridViewTextBoxColumn1
            // 
            this.offsetDataGridViewTextBoxColumn1.DataPropertyName = "offset";
            this.offsetDataGridViewTextBoxColumn1.HeaderText = "Offset";
            this.offsetDataGridViewTextBoxColumn1.MinimumWidth = 6;
            this.offsetDataGridViewTextBoxColumn1.Name = "offsetDataGridViewTextBoxColumn1";
            // 
            // payItemNumberDataGridViewTextBoxColumn1
            // 
            this.payItemNumberDataGridViewTextBoxColumn1.DataPropertyName = "payItemNumber";
            this.payItemNumberDataGridViewTextBoxColumn1.HeaderText = "Pay Item";
            this.payItemNumberDataGridViewTextBoxColumn1.MinimumWidth = 6;
            this.payItemNumberDataGridViewTextBoxColumn1.Name = "payItemNumberDataGridViewTextBoxColumn1";
            // 
            // latitudeDataGridViewTextBoxColumn1
            // 
            this.latitudeDataGridViewTextBoxColumn1.DataPropertyName = "latitude";
            this.latitudeDataGridViewTextBoxColumn1.HeaderText = "latitude";
            this.latitudeDataGridViewTextBoxColumn1.MinimumWidth = 6;
            this.latitudeDataGridViewTextBoxColumn1.Name = "latitudeDataGridViewTextBoxColumn1";
            this.latitudeDataGridViewTextBoxColumn1.Visible = false;
            // 
            // longitudeDataGridViewTextBoxColumn1
            // 
            this.longitudeDataGridViewTextBoxColumn1.DataPropertyName = "longitude";
            this.longitudeDataGridViewTextBoxColumn1.HeaderText = "longitude";
            this.longitudeDataGridViewTextBoxColumn1.MinimumWidth = 6;
            this.longitudeDataGridViewTextBoxColumn1.Name = "longitudeDataGridViewTextBoxColumn1";
            this.longitudeDataGridViewTextBoxColumn1.Visible = false;
            // 
            // contextMenuStripForLoadCenterDatagrid
            // 
            this.contextMenuStripForLoadCenterDatagrid.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.contextMenuStripForLoadCenterDatagrid.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.renumberLoadCentersToolStrip});
            this.contextMenuStripForLoadCenterDatagrid.Name = "contextMenuStripForLightPolesDataGrid";
            this.contextMenuStripForLoadCenterDatagrid.Size = new System.Drawing.Size(237, 28);
            // 
            // renumberLoadCentersToolStrip
            // 
            this.renumberLoadCentersToolStrip.Name = "renumberLoadCentersToolStrip";
            this.renumberLoadCentersToolStrip.Size = new System.Drawing.Size(236, 24);
            this.renumberLoadCentersToolStrip.Text = "Renumber Load Centers";
            this.renumberLoadCentersToolStrip.Click += new System.EventHandler(this.renumberLoadCentersToolStrip_Click);
            // 
            // loadCenterDataObjectBindingSource
            // 
            this.loadCenterDataObjectBindingSource.DataSource = typeof(C3DLightPoleData.LoadCenterDataObject);
            // 
            // buttonProcessLoadCenters
            // 
            this.buttonProcessLoadCenters.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonProcessLoadCenters.Location = new System.Drawing.Point(8, 445);
            this.buttonProcessLoadCenters.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.buttonProcessLoadCenters.Name = "buttonProcessLoadCenters";
            this.buttonProcessLoadCenters.Size = new System.Drawing.Size(209, 35);
            this.buttonProcessLoadCenters.TabIndex = 4;
            this.buttonProcessLoadCenters.Text = "Process/Save Load Centers";
            this.buttonProcessLoadCenters.UseVisualStyleBackColor = true;
            this.buttonProcessLoadCenters.Click += new System.EventHandler(this.buttonProcessLoadCenters_Click);
            // 
            // buttonCreateLoadCenterReport
            // 
            this.buttonCreateLoadCenterReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCreateLoadCenterReport.Location = new System.Drawing.Point(225, 443);
            this.buttonCreateLoadCenterReport.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.buttonCreateLoadCenterReport.Name = "buttonCreateLoadCenterReport";
            this.buttonCreateLoadCenterReport.Size = new System.Drawing.Size(209, 35);
            this.buttonCreateLoadCenterReport.TabIndex = 6;
            this.buttonCreateLoadCenterReport.Text = "Create Load Center Report";
            this.buttonCreateLoadCenterReport.UseVisualStyleBackColor = true;
            this.buttonCreateLoadCenterReport.Click += new System.EventHandler(this.buttonCreateLoadCenterReport_Click);
            // 
            // menuStripMainForm
            // 
            this.menuStripMainForm.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.menuStripMainForm.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lightPolesToolStripMenuItem,
            this.loadCenterToolStripMenuItem});
            this.menuStripMainForm.Location = new System.Drawing.Point(0, 0);
            this.menuStripMainForm.Name = "menuStripMainForm";
            this.menuStripMainForm.Padding = new System.Windows.Forms.Padding(8, 3, 0, 3);
            this.menuStripMainForm.Size = new System.Drawing.Size(1861, 30);
            this.menuStripMainForm.TabIndex = 7;
            this.menuStripMainForm.Text = "menuStrip1";
            // 
            // lightPolesToolStripMenuItem
            // 
            this.lightPolesToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.updateLightPolePropertiesToolStripMenuItem,
            this.renumberLightPolesToolStripMenuItem});
            this.lightPolesToolStripMenuItem.Name = "lightPolesToolStripMenuItem";
            this.lightPolesToolStripMenuItem.Size = new System.Drawing.Size(94, 24);
            this.lightPolesToolStripMenuItem.Text = "Light Poles";
            // 
            // updateLightPolePropertiesToolStripMenuItem
            // 
            this.updateLightPolePropertiesToolStripMenuItem.Name = "updateLightPolePropertiesToolStripMenuItem";
            this.updateLightPolePropertiesToolStripMenuItem.Size = new System.Drawing.Size(281, 26);
            this.updateLightPolePropertiesToolStripMenuItem.Text = "Update Light Pole Properties";
            this.updateLightPolePropertiesToolStripMenuItem.Click += new System.EventHandler(this.updateLightPolePropertiesToolStripMenuItem_Click);
            // 
            // renumberLightPolesToolStripMenuItem
            // 
            this.renumberLightPolesToolStripMenuItem.Name = "renumberLightPolesToolStripMenuItem";
            this.renumberLightPolesToolStripMenuItem.Size = new System.Drawing.Size(281, 26);
            this.renumberLightPolesToolStripMenuItem.Text = "Renumber Light Poles";
            this.renumberLightPolesToolStripMenuItem.Click += new System.EventHandler(this.renumberLightPolesToolStripMenuItem_Click);
            // 
            // loadCenterToolStripMenuItem
            // 
            this.loadCenterToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.renumberLoadCentersToolStripMenuItem});
            this.loadCenterToolStripMenuItem.Name = "loadCenterToolStripMenuItem";
            this.loadCenterToolStripMenuItem.Size = new System.Drawing.Size(103, 24);
            this.loadCenterToolStripMenuItem.Text = "Load Center";
            // 
            // renumberLoadCentersToolStripMenuItem
            // 
            this.renumberLoadCentersToolStripMenuItem.Name = "renumberLoadCentersToolStripMenuItem";
            this.renumberLoadCentersToolStripMenuItem.Size = new System.Drawing.Size(250, 26);
            this.renumberLoadCentersToolStripMenuItem.Text = "Renumber Load Centers";
            this.renumberLoadCentersToolStripMenuItem.Click += new System.EventHandler(this.renumberLoadCentersToolStripMenuItem_Click);
            // 
            // FormPoleData
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1861, 1249);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.menuStripMainForm);
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1877, 1219);
            this.Name = "FormPoleData";
            this.Text = "Pole Manager";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormPoleData_FormClosing);
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewLightPoleData)).EndInit();
            this.contextMenuStripForLightPolesDataGrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.lightPoleDataObjectBindingSource)).EndInit();
            this.groupBox2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewLoadCenter)).EndInit();
            this.contextMenuStripForLoadCenterDatagrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.loadCenterDataObjectBindingSource)).EndInit();
            this.menuStripMainForm.ResumeLayout(false);
            this.menuStripMainForm.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.BindingSource loadCenterDataObjectBindingSource;
        private System.Windows.Forms.BindingSource lightPoleDataObjectBindingSource;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.DataGridViewTextBoxColumn strDBObjectIdDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn loadCenterNumberDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn eastingDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn northingDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn alignmentDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn stationDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn offsetDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn payItemNumberDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn latitudeDataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn longitudeDataGridViewTextBoxColumn1;
        private System.Windows.Forms.Button buttonProcessLightPoles;
        private System.Windows.Forms.Button buttonProcessLoadCenters;
        private System.Windows.Forms.Button buttonCreateLightPoleReport;
        private System.Windows.Forms.Button buttonCreateLoadCenterReport;
        public System.Windows.Forms.DataGridView dataGridViewLoadCenter;
        private System.Windows.Forms.MenuStrip menuStripMainForm;
        private System.Windows.Forms.ToolStripMenuItem lightPolesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem updateLightPolePropertiesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem renumberLightPolesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadCenterToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem renumberLoadCentersToolStripMenuItem;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripForLightPolesDataGrid;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemUpdateLightPoleData;
        private System.Windows.Forms.ToolStripMenuItem renumberLightPolesToolStripMenuItem1;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripForLoadCenterDatagrid;
        private System.Windows.Forms.ToolStripMenuItem renumberLoadCentersToolStrip;
        public System.Windows.Forms.DataGridView dataGridViewLightPoleData;
        private System.Windows.Forms.DataGridViewTextBoxColumn objectidDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn poleNumberDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn eastingDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn northingDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn alignmentDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn stationDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn offsetDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn foundationTypeDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn armLengthDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn armRiseDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn luminaireMountingHeightDataGridViewTextBoxColumn;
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
        private System.Windows.Forms.DataGridViewTextBoxColumn payItemNumberDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn poleOwnerDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn poleTypeDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn latitudeDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn longitudeDataGridViewTextBoxColumn;
    }
}

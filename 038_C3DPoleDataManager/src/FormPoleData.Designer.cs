namespace C3DPoleDataManager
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
            this.buttonProcessLightPoles = new System.Windows.Forms.Button();
            this.buttonProcessLoadCenters = new System.Windows.Forms.Button();
            this.buttonCreateLightPoleReport = new System.Windows.Forms.Button();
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
            this.groupBox1.Location = new System.Drawing.Point(12, 27);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(1372, 455);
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
            this.dataGridViewLightPoleData.Location = new System.Drawing.Point(6, 19);
            this.dataGridViewLightPoleData.Margin = new System.Windows.Forms.Padding(1);
            this.dataGridViewLightPoleData.Name = "dataGridViewLightPoleData";
            this.dataGridViewLightPoleData.Size = new System.Drawing.Size(1360, 397);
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
            this.objectidDataGridViewTextBoxColumn.Name = "objectidDataGridViewTextBoxColumn";
            this.objectidDataGridViewTextBoxColumn.Visible = false;
            // 
            // poleNumberDataGridViewTextBoxColumn
            // 
            this.poleNumberDataGridViewTextBoxColumn.DataPropertyName = "poleNumber";
            this.poleNumberDataGridViewTextBoxColumn.HeaderText = "Pole No.";
            this.poleNumberDataGridViewTextBoxColumn.Name = "poleNumberDataGridViewTextBoxColumn";
            this.poleNumberDataGridViewTextBoxColumn.Width = 57;
            // 
            // eastingDataGridViewTextBoxColumn
            // 
            this.eastingDataGridViewTextBoxColumn.DataPropertyName = "easting";
            this.eastingDataGridViewTextBoxColumn.HeaderText = "Easting";
            this.eastingDataGridViewTextBoxColumn.Name = "eastingDataGridViewTextBoxColumn";
            this.eastingDataGridViewTextBoxColumn.Width = 57;
            // 
            // northingDataGridViewTextBoxColumn
            // 
            this.northingDataGridViewTextBoxColumn.DataPropertyName = "northing";
            this.northingDataGridViewTextBoxColumn.HeaderText = "Northing";
            this.northingDataGridViewTextBoxColumn.Name = "northingDataGridViewTextBoxColumn";
            this.northingDataGridViewTextBoxColumn.Width = 57;
            // 
            // alignmentDataGridViewTextBoxColumn
            // 
            this.alignmentDataGridViewTextBoxColumn.DataPropertyName = "alignment";
            this.alignmentDataGridViewTextBoxColumn.HeaderText = "Baseline";
            this.alignmentDataGridViewTextBoxColumn.Name = "alignmentDataGridViewTextBoxColumn";
            this.alignmentDataGridViewTextBoxColumn.Width = 57;
            // 
            // stationDataGridViewTextBoxColumn
            // 
            this.stationDataGridViewTextBoxColumn.DataPropertyName = "station";
            this.stationDataGridViewTextBoxColumn.HeaderText = "Station";
            this.stationDataGridViewTextBoxColumn.Name = "stationDataGridViewTextBoxColumn";
            this.stationDataGridViewTextBoxColumn.Width = 57;
            // 
            // offsetDataGridViewTextBoxColumn
            // 
            this.offsetDataGridViewTextBoxColumn.DataPropertyName = "offset";
            this.offsetDataGridViewTextBoxColumn.HeaderText = "Offset";
            this.offsetDataGridViewTextBoxColumn.Name = "offsetDataGridViewTextBoxColumn";
            this.offsetDataGridViewTextBoxColumn.Width = 57;
            // 
            // foundationTypeDataGridViewTextBoxColumn
            // 
            this.foundationTypeDataGridViewTextBoxColumn.DataPropertyName = "foundationType";
            this.foundationTypeDataGridViewTextBoxColumn.HeaderText = "Foundation";
            this.foundationTypeDataGridViewTextBoxColumn.Name = "foundationTypeDataGridViewTextBoxColumn";
            this.foundationTypeDataGridViewTextBoxColumn.Width = 58;
            // 
            // armLengthDataGridViewTextBoxColumn
            // 
            this.armLengthDataGridViewTextBoxColumn.DataPropertyName = "armLength";
            this.armLengthDataGridViewTextBoxColumn.HeaderText = "Arm Length";
            this.armLengthDataGridViewTextBoxColumn.Name = "armLengthDataGridViewTextBoxColumn";
            this.armLengthDataGridViewTextBoxColumn.Width = 57;
            // 
            // armRiseDataGridViewTextBoxColumn
            // 
            this.armRiseDataGridViewTextBoxColumn.DataPropertyName = "armRise";
            this.armRiseDataGridViewTextBoxColumn.HeaderText = "Arm Rise";
            this.armRiseDataGridViewTextBoxColumn.Name = "armRiseDataGridViewTextBoxColumn";
            this.armRiseDataGridViewTextBoxColumn.Width = 57;
            // 
            // luminaireMountingHeightDataGridViewTextBoxColumn
            // 
            this.luminaireMountingHeightDataGridViewTextBoxColumn.DataPropertyName = "luminaireMountingHeight";
            this.luminaireMountingHeightDataGridViewTextBoxColumn.HeaderText = "Mount Height";
            this.luminaireMountingHeightDataGridViewTextBoxColumn.Name = "luminaireMountingHeightDataGridViewTextBoxColumn";
            this.luminaireMountingHeightDataGridViewTextBoxColumn.Width = 57;
            // 
            // numberOfLuminairesDataGridViewTextBoxColumn
            // 
            this.numberOfLuminairesDataGridViewTextBoxColumn.DataPropertyName = "numberOfLuminaires";
            this.numberOfLuminairesDataGridViewTextBoxColumn.HeaderText = "Qty Luminaires";
            this.numberOfLuminairesDataGridViewTextBoxColumn.Name = "numberOfLuminairesDataGridViewTextBoxColumn";
            this.numberOfLuminairesDataGridViewTextBoxColumn.Width = 57;
            // 
            // luminaireTypeDataGridViewTextBoxColumn
            // 
            this.luminaireTypeDataGridViewTextBoxColumn.DataPropertyName = "luminaireType";
            this.luminaireTypeDataGridViewTextBoxColumn.HeaderText = "Luminaire Type";
            this.luminaireTypeDataGridViewTextBoxColumn.Name = "luminaireTypeDataGridViewTextBoxColumn";
            this.luminaireTypeDataGridViewTextBoxColumn.Width = 58;
            // 
            // luminaireMakeModelDataGridViewTextBoxColumn
            // 
            this.luminaireMakeModelDataGridViewTextBoxColumn.DataPropertyName = "luminaireMakeModel";
            this.luminaireMakeModelDataGridViewTextBoxColumn.HeaderText = "Make\\ Model";
            this.luminaireMakeModelDataGridViewTextBoxColumn.Name = "luminaireMakeModelDataGridViewTextBoxColumn";
            this.luminaireMakeModelDataGridViewTextBoxColumn.Width = 57;
            // 
            // luminaireLumensDataGridViewTextBoxColumn
            // 
            this.luminaireLumensDataGridViewTextBoxColumn.DataPropertyName = "luminaireLumens";
            this.luminaireLumensDataGridViewTextBoxColumn.HeaderText = "Lumens";
            this.luminaireLumensDataGridViewTextBoxColumn.Name = "luminaireLumensDataGridViewTextBoxColumn";
            this.luminaireLumensDataGridViewTextBoxColumn.Width = 57;
            // 
            // luminaireIESDistributionTypeDataGridViewTextBoxColumn
            // 
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.DataPropertyName = "luminaireIESDistributionType";
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.HeaderText = "IES Distribution Type";
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.Name = "luminaireIESDistributionTypeDataGridViewTextBoxColumn";
            this.luminaireIESDistributionTypeDataGridViewTextBoxColumn.Width = 57;
            // 
            // luminaireCCTDataGridViewTextBoxColumn
            // 
            this.luminaireCCTDataGridViewTextBoxColumn.DataPropertyName = "luminaireCCT";
            this.luminaireCCTDataGridViewTextBoxColumn.HeaderText = "CCT (K)";
            this.luminaireCCTDataGridViewTextBoxColumn.Name = "luminaireCCTDataGridViewTextBoxColumn";
            this.luminaireCCTDataGridViewTextBoxColumn.Width = 57;
            // 
            // luminaireTiltDataGridViewTextBoxColumn
            // 
            this.luminaireTiltDataGridViewTextBoxColumn.DataPropertyName = "luminaireTilt";
            this.luminaireTiltDataGridViewTextBoxColumn.HeaderText = "Tilt (deg)";
            this.luminaireTiltDataGridViewTextBoxColumn.Name = "luminaireTiltDataGridViewTextBoxColumn";
            this.luminaireTiltDataGridViewTextBoxColumn.Width = 58;
            // 
            // luminaireWattageDataGridViewTextBoxColumn
            // 
            this.luminaireWattageDataGridViewTextBoxColumn.DataPropertyName = "luminaireWattage";
            this.luminaireWattageDataGridViewTextBoxColumn.HeaderText = "Luminaire Watts";
            this.luminaireWattageDataGridViewTextBoxColumn.Name = "luminaireWattageDataGridViewTextBoxColumn";
            this.luminaireWattageDataGridViewTextBoxColumn.Width = 57;
            // 
            // luminaireVoltageDataGridViewTextBoxColumn
            // 
            this.luminaireVoltageDataGridViewTextBoxColumn.DataPropertyName = "luminaireVoltage";
            this.luminaireVoltageDataGridViewTextBoxColumn.HeaderText = "Luminaire Volts";
            this.luminaireVoltageDataGridViewTextBoxColumn.Name = "luminaireVoltageDataGridViewTextBoxColumn";
            this.luminaireVoltageDataGridViewTextBoxColumn.Width = 57;
            // 
            // loadCenterNumberDataGridViewTextBoxColumn
            // 
            this.loadCenterNumberDataGridViewTextBoxColumn.DataPropertyName = "loadCenterNumber";
            this.loadCenterNumberDataGridViewTextBoxColumn.HeaderText = "Load Center No.";
            this.loadCenterNumberDataGridViewTextBoxColumn.Name = "loadCenterNumberDataGridViewTextBoxColumn";
            this.loadCenterNumberDataGridViewTextBoxColumn.Width = 57;
            // 
            // circuitNumberDataGridViewTextBoxColumn
            // 
            this.circuitNumberDataGridViewTextBoxColumn.DataPropertyName = "circuitNumber";
            this.circuitNumberDataGridViewTextBoxColumn.HeaderText = "Circuit No.";
            this.circuitNumberDataGridViewTextBoxColumn.Name = "circuitNumberDataGridViewTextBoxColumn";
            this.circuitNumberDataGridViewTextBoxColumn.Width = 58;
            // 
            // maintainingAgencyDataGridViewTextBoxColumn
            // 
            this.maintainingAgencyDataGridViewTextBoxColumn.DataPropertyName = "maintainingAgency";
            this.maintainingAgencyDataGridViewTextBoxColumn.HeaderText = "Maintaining Agency";
            this.maintainingAgencyDataGridViewTextBoxColumn.Name = "maintainingAgencyDataGridViewTextBoxColumn";
            this.maintainingAgencyDataGridViewTextBoxColumn.Width = 57;
            // 
            // payItemNumberDataGridViewTextBoxColumn
            // 
            this.payItemNumberDataGridViewTextBoxColumn.DataPropertyName = "payItemNumber";
            this.payItemNumberDataGridViewTextBoxColumn.HeaderText = "Pay Item";
            this.payItemNumberDataGridViewTextBoxColumn.Name = "payItemNumberDataGridViewTextBoxColumn";
            this.payItemNumberDataGridViewTextBoxColumn.Width = 57;
            // 
            // poleOwnerDataGridViewTextBoxColumn
            // 
            this.poleOwnerDataGridViewTextBoxColumn.DataPropertyName = "poleOwner";
            this.poleOwnerDataGridViewTextBoxColumn.HeaderText = "poleOwner";
            this.poleOwnerDataGridViewTextBoxColumn.Name = "poleOwnerDataGridViewTextBoxColumn";
            this.poleOwnerDataGridViewTextBoxColumn.Visible = false;
            // 
            // poleTypeDataGridViewTextBoxColumn
            // 
            this.poleTypeDataGridViewTextBoxColumn.DataPropertyName = "poleType";
            this.poleTypeDataGridViewTextBoxColumn.HeaderText = "poleType";
            this.poleTypeDataGridViewTextBoxColumn.Name = "poleTypeDataGridViewTextBoxColumn";
            this.poleTypeDataGridViewTextBoxColumn.Visible = false;
            // 
            // latitudeDataGridViewTextBoxColumn
            // 
            this.latitudeDataGridViewTextBoxColumn.DataPropertyName = "latitude";
            this.latitudeDataGridViewTextBoxColumn.HeaderText = "latitude";
            this.latitudeDataGridViewTextBoxColumn.Name = "latitudeDataGridViewTextBoxColumn";
            this.latitudeDataGridViewTextBoxColumn.Visible = false;
            // 
            // longitudeDataGridViewTextBoxColumn
            // 
            this.longitudeDataGridViewTextBoxColumn.DataPropertyName = "longitude";
            this.longitudeDataGridViewTextBoxColumn.HeaderText = "longitude";
            this.longitudeDataGridViewTextBoxColumn.Name = "longitudeDataGridViewTextBoxColumn";
            this.longitudeDataGridViewTextBoxColumn.Visible = false;
            // 
            // contextMenuStripForLightPolesDataGrid
            // 
            this.contextMenuStripForLightPolesDataGrid.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuItemUpdateLightPoleData,
            this.renumberLightPolesToolStripMenuItem1});
            this.contextMenuStripForLightPolesDataGrid.Name = "contextMenuStripForLightPolesDataGrid";
            this.contextMenuStripForLightPolesDataGrid.Size = new System.Drawing.Size(225, 48);
            // 
            // toolStripMenuItemUpdateLightPoleData
            // 
            this.toolStripMenuItemUpdateLightPoleData.Name = "toolStripMenuItemUpdateLightPoleData";
            this.toolStripMenuItemUpdateLightPoleData.Size = new System.Drawing.Size(224, 22);
            this.toolStripMenuItemUpdateLightPoleData.Text = "Update Light Pole Properties";
            this.toolStripMenuItemUpdateLightPoleData.Click += new System.EventHandler(this.toolStripMenuItemUpdateLightPoleData_Click);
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
            this.lightPoleDataObjectBindingSource.DataSource = typeof(C3DLightPoleData.LightPoleDataObject);
            // 
            // groupBox2
            // 
            this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBox2.Controls.Add(this.dataGridViewLoadCenter);
            this.groupBox2.Controls.Add(this.buttonProcessLoadCenters);
            this.groupBox2.Controls.Add(this.buttonCreateLoadCenterReport);
            this.groupBox2.Location = new System.Drawing.Point(12, 488);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(759, 317);
            this.groupBox2.TabIndex = 2;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Load Center Data";
            // 
            // dataGridViewLoadCenter
            // 
            this.dataGridViewLoadCenter.AutoGenerateColumns = false;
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
            this.dataGridViewLoadCenter.Location = new System.Drawing.Point(6, 19);
            this.dataGridViewLoadCenter.Name = "dataGridViewLoadCenter";
            this.dataGridViewLoadCenter.Size = new System.Drawing.Size(741, 264);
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
            this.strDBObjectIdDataGridViewTextBoxColumn.Name = "strDBObjectIdDataGridViewTextBoxColumn";
            this.strDBObjectIdDataGridViewTextBoxColumn.Visible = false;
            // 
            // loadCenterNumberDataGridViewTextBoxColumn1
            // 
            this.loadCenterNumberDataGridViewTextBoxColumn1.DataPropertyName = "loadCenterNumber";
            this.loadCenterNumberDataGridViewTextBoxColumn1.HeaderText = "Load Center No.";
            this.loadCenterNumberDataGridViewTextBoxColumn1.Name = "loadCenterNumberDataGridViewTextBoxColumn1";
            // 
            // eastingDataGridViewTextBoxColumn1
            // 
            this.eastingDataGridViewTextBoxColumn1.DataPropertyName = "easting";
            this.eastingDataGridViewTextBoxColumn1.HeaderText = "Easting";
            this.eastingDataGridViewTextBoxColumn1.Name = "eastingDataGridViewTextBoxColumn1";
            // 
            // northingDataGridViewTextBoxColumn1
            // 
            this.northingDataGridViewTextBoxColumn1.DataPropertyName = "northing";
            this.northingDataGridViewTextBoxColumn1.HeaderText = "Northing";
            this.northingDataGridViewTextBoxColumn1.Name = "northingDataGridViewTextBoxColumn1";
            // 
            // alignmentDataGridViewTextBoxColumn1
            // 
            this.alignmentDataGridViewTextBoxColumn1.DataPropertyName = "alignment";
            this.alignmentDataGridViewTextBoxColumn1.HeaderText = "Baseline";
            this.alignmentDataGridViewTextBoxColumn1.Name = "alignmentDataGridViewTextBoxColumn1";
            // 
            // stationDataGridViewTextBoxColumn1
            // 
            this.stationDataGridViewTextBoxColumn1.DataPropertyName = "station";
            this.stationDataGridViewTextBoxColumn1.HeaderText = "Station";
            this.stationDataGridViewTextBoxColumn1.Name = "stationDataGridViewTextBoxColumn1";
            // 
            // offsetDataGridViewTextBoxColumn1
            // 
            this.offsetDataGridViewTextBoxColumn1.DataPropertyName = "offset";
            this.offsetDataGridViewTextBoxColumn1.HeaderText = "Offset";
            this.offsetDataGridViewTextBoxColumn1.Name = "offsetDataGridViewTextBoxColumn1";
            // 
            // payItemNumberDataGridViewTextBoxColumn1
            // 
            this.payItemNumberDataGridViewTextBoxColumn1.DataPropertyName = "payItemNumber";
            this.payItemNumberDataGridViewTextBoxColumn1.HeaderText = "Pay Item";
            this.payItemNumberDataGridViewTextBoxColumn1.Name = "payItemNumberDataGridViewTextBoxColumn1";
            // 
            // latitudeDataGridViewTextBoxColumn1
            // 
            this.latitudeDataGridViewTextBoxColumn1.DataPropertyName = "latitude";
            this.latitudeDataGridViewTextBoxColumn1.HeaderText = "latitude";
            this.latitudeDataGridViewTextBoxColumn1.Name = "latitudeDataGridViewTextBoxColumn1";
            this.latitudeDataGridViewTextBoxColumn1.Visible = false;
            // 
            // longitudeDataGridViewTextBoxColumn1
            // 
            this.longitudeDataGridViewTextBoxColumn1.DataPropertyName = "longitude";
            this.longitudeDataGridViewTextBoxColumn1.HeaderText = "longitude";
            this.longitudeDataGridViewTextBoxColumn1.Name = "longitudeDataGridViewTextBoxColumn1";
            this.longitudeDataGridViewTextBoxColumn1.Visible = false;
            // 
            // contextMenuStripForLoadCenterDatagrid
            // 
            this.contextMenuStripForLoadCenterDatagrid.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.renumberLoadCentersToolStrip});
            this.contextMenuStripForLoadCenterDatagrid.Name = "contextMenuStripForLightPolesDataGrid";
            this.contextMenuStripForLoadCenterDatagrid.Size = new System.Drawing.Size(202, 26);
            // 
            // renumberLoadCentersToolStrip
            // 
            this.renumberLoadCentersToolStrip.Name = "renumberLoadCentersToolStrip";
            this.renumberLoadCentersToolStrip.Size = new System.Drawing.Size(201, 22);
            this.renumberLoadCentersToolStrip.Text = "Renumber Load Centers";
            this.renumberLoadCentersToolStrip.Click += new System.EventHandler(this.renumberLoadCentersToolStrip_Click);
            // 
            // loadCenterDataObjectBindingSource
            // 
            this.loadCenterDataObjectBindingSource.DataSource = typeof(C3DLightPoleData.LoadCenterDataObject);
            // 
            // buttonProcessLightPoles
            // 
            this.buttonProcessLightPoles.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonProcessLightPoles.Location = new System.Drawing.Point(6, 420);
            this.buttonProcessLightPoles.Name = "buttonProcessLightPoles";
            this.buttonProcessLightPoles.Size = new System.Drawing.Size(157, 23);
            this.buttonProcessLightPoles.TabIndex = 3;
            this.buttonProcessLightPoles.Text = "Process/Save Light Poles";
            this.buttonProcessLightPoles.UseVisualStyleBackColor = true;
            this.buttonProcessLightPoles.Click += new System.EventHandler(this.buttonProcessLightPoles_Click);
            // 
            // buttonProcessLoadCenters
            // 
            this.buttonProcessLoadCenters.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonProcessLoadCenters.Location = new System.Drawing.Point(6, 289);
            this.buttonProcessLoadCenters.Name = "buttonProcessLoadCenters";
            this.buttonProcessLoadCenters.Size = new System.Drawing.Size(157, 23);
            this.buttonProcessLoadCenters.TabIndex = 4;
            this.buttonProcessLoadCenters.Text = "Process/Save Load Centers";
            this.buttonProcessLoadCenters.UseVisualStyleBackColor = true;
            this.buttonProcessLoadCenters.Click += new System.EventHandler(this.buttonProcessLoadCenters_Click);
            // 
            // buttonCreateLightPoleReport
            // 
            this.buttonCreateLightPoleReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCreateLightPoleReport.Location = new System.Drawing.Point(169, 420);
            this.buttonCreateLightPoleReport.Name = "buttonCreateLightPoleReport";
            this.buttonCreateLightPoleReport.Size = new System.Drawing.Size(157, 23);
            this.buttonCreateLightPoleReport.TabIndex = 5;
            this.buttonCreateLightPoleReport.Text = "Create Light Pole Report";
            this.buttonCreateLightPoleReport.UseVisualStyleBackColor = true;
            this.buttonCreateLightPoleReport.Click += new System.EventHandler(this.buttonCreateLightPoleReport_Click);
            // 
            // buttonCreateLoadCenterReport
            // 
            this.buttonCreateLoadCenterReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCreateLoadCenterReport.Location = new System.Drawing.Point(169, 288);
            this.buttonCreateLoadCenterReport.Name = "buttonCreateLoadCenterReport";
            this.buttonCreateLoadCenterReport.Size = new System.Drawing.Size(157, 23);
            this.buttonCreateLoadCenterReport.TabIndex = 6;
            this.buttonCreateLoadCenterReport.Text = "Create Load Center Report";
            this.buttonCreateLoadCenterReport.UseVisualStyleBackColor = true;
            this.buttonCreateLoadCenterReport.Click += new System.EventHandler(this.buttonCreateLoadCenterReport_Click);
            // 
            // menuStripMainForm
            // 
            this.menuStripMainForm.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lightPolesToolStripMenuItem,
            this.loadCenterToolStripMenuItem});
            this.menuStripMainForm.Location = new System.Drawing.Point(0, 0);
            this.menuStripMainForm.Name = "menuStripMainForm";
            this.menuStripMainForm.Size = new System.Drawing.Size(1396, 24);
            this.menuStripMainForm.TabIndex = 7;
            this.menuStripMainForm.Text = "menuStrip1";
            // 
            // lightPolesToolStripMenuItem
            // 
            this.lightPolesToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.updateLightPolePropertiesToolStripMenuItem,
            this.renumberLightPolesToolStripMenuItem});
            this.lightPolesToolStripMenuItem.Name = "lightPolesToolStripMenuItem";
            this.lightPolesToolStripMenuItem.Size = new System.Drawing.Size(77, 20);
            this.lightPolesToolStripMenuItem.Text = "Light Poles";
            // 
            // updateLightPolePropertiesToolStripMenuItem
            // 
            this.updateLightPolePropertiesToolStripMenuItem.Name = "updateLightPolePropertiesToolStripMenuItem";
            this.updateLightPolePropertiesToolStripMenuItem.Size = new System.Drawing.Size(224, 22);
            this.updateLightPolePropertiesToolStripMenuItem.Text = "Update Light Pole Properties";
            this.updateLightPolePropertiesToolStripMenuItem.Click += new System.EventHandler(this.updateLightPolePropertiesToolStripMenuItem_Click);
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
            this.renumberLoadCentersToolStripMenuItem});
            this.loadCenterToolStripMenuItem.Name = "loadCenterToolStripMenuItem";
            this.loadCenterToolStripMenuItem.Size = new System.Drawing.Size(83, 20);
            this.loadCenterToolStripMenuItem.Text = "Load Center";
            // 
            // renumberLoadCentersToolStripMenuItem
            // 
            this.renumberLoadCentersToolStripMenuItem.Name = "renumberLoadCentersToolStripMenuItem";
            this.renumberLoadCentersToolStripMenuItem.Size = new System.Drawing.Size(201, 22);
            this.renumberLoadCentersToolStripMenuItem.Text = "Renumber Load Centers";
            this.renumberLoadCentersToolStripMenuItem.Click += new System.EventHandler(this.renumberLoadCentersToolStripMenuItem_Click);
            // 
            // FormPoleData
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1396, 812);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.menuStripMainForm);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1412, 809);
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

        #endregion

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

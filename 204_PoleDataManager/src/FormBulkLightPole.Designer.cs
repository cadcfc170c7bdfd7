namespace PoleDataManager {
    partial class FormBulkLightPole {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent() {
            this.textBoxMaintainingAgency = new System.Windows.Forms.TextBox();
            this.labelMaintainingAgency = new System.Windows.Forms.Label();
            this.labelFoundationType = new System.Windows.Forms.Label();
            this.labelArmLength = new System.Windows.Forms.Label();
            this.textBoxNumberLuminaires = new System.Windows.Forms.TextBox();
            this.labelNumberLuminaires = new System.Windows.Forms.Label();
            this.labelLuminaireType = new System.Windows.Forms.Label();
            this.textBoxLuminaireMakeModel = new System.Windows.Forms.TextBox();
            this.labelMakeModel = new System.Windows.Forms.Label();
            this.textBoxLuminaireLumens = new System.Windows.Forms.TextBox();
            this.labelLumens = new System.Windows.Forms.Label();
            this.labelIESDistribution = new System.Windows.Forms.Label();
            this.labelCCT = new System.Windows.Forms.Label();
            this.labelMountingHeight = new System.Windows.Forms.Label();
            this.textBoxLuminaireTilt = new System.Windows.Forms.TextBox();
            this.labelTilt = new System.Windows.Forms.Label();
            this.textBoxLuminaireWattage = new System.Windows.Forms.TextBox();
            this.labelLuminaireWattage = new System.Windows.Forms.Label();
            this.textBoxLoadCenter = new System.Windows.Forms.TextBox();
            this.labelLoadCenterNumber = new System.Windows.Forms.Label();
            this.textBoxCircuitNumber = new System.Windows.Forms.TextBox();
            this.labelCircuitNumber = new System.Windows.Forms.Label();
            this.checkBoxMaintainingAgency = new System.Windows.Forms.CheckBox();
            this.checkBoxLuminaireType = new System.Windows.Forms.CheckBox();
            this.checkBoxNumberLuminaires = new System.Windows.Forms.CheckBox();
            this.checkBoxArmLength = new System.Windows.Forms.CheckBox();
            this.checkBoxFoundationType = new System.Windows.Forms.CheckBox();
            this.checkBoxLuminareCCT = new System.Windows.Forms.CheckBox();
            this.checkBoxIESDistribution = new System.Windows.Forms.CheckBox();
            this.checkBoxLuminaireLumens = new System.Windows.Forms.CheckBox();
            this.checkBoxLuminaireMakeModel = new System.Windows.Forms.CheckBox();
            this.checkBoxLuminaireLoadCenter = new System.Windows.Forms.CheckBox();
            this.checkBoxLuminaireWattage = new System.Windows.Forms.CheckBox();
            this.checkBoxLuminaireTilt = new System.Windows.Forms.CheckBox();
            this.checkBoxMountingHeight = new System.Windows.Forms.CheckBox();
            this.checkBoxCircuitNumber = new System.Windows.Forms.CheckBox();
            this.buttonSelectAll = new System.Windows.Forms.Button();
            this.buttonSelectNone = new System.Windows.Forms.Button();
            this.buttonCommit = new System.Windows.Forms.Button();
            this.Cancel = new System.Windows.Forms.Button();
            this.checkBoxArmRise = new System.Windows.Forms.CheckBox();
            this.labelArmRise = new System.Windows.Forms.Label();
            this.checkBoxLuminaireVoltage = new System.Windows.Forms.CheckBox();
            this.labelLuminaireVoltage = new System.Windows.Forms.Label();
            this.comboBoxFoundationType = new System.Windows.Forms.ComboBox();
            this.comboBoxArmLength = new System.Windows.Forms.ComboBox();
            this.comboBoxArmRise = new System.Windows.Forms.ComboBox();
            this.comboBoxMountingHeight = new System.Windows.Forms.ComboBox();
            this.comboBoxLuminaireType = new System.Windows.Forms.ComboBox();
            this.comboBoxIESDistribution = new System.Windows.Forms.ComboBox();
            this.comboBoxCCT = new System.Windows.Forms.ComboBox();
            this.comboBoxVoltage = new System.Windows.Forms.ComboBox();
            this.checkBoxLuminaireAngle = new System.Windows.Forms.CheckBox();
            this.textBoxLuminaireAngle = new System.Windows.Forms.TextBox();
            this.labelLuminaireAngle = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // textBoxMaintainingAgency
            // 
            this.textBoxMaintainingAgency.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxMaintainingAgency.Location = new System.Drawing.Point(147, 420);
            this.textBoxMaintainingAgency.Name = "textBoxMaintainingAgency";
            this.textBoxMaintainingAgency.Size = new System.Drawing.Size(148, 20);
            this.textBoxMaintainingAgency.TabIndex = 5;
            // 
            // labelMaintainingAgency
            // 
            this.labelMaintainingAgency.AutoSize = true;
            this.labelMaintainingAgency.Location = new System.Drawing.Point(31, 427);
            this.labelMaintainingAgency.Name = "labelMaintainingAgency";
            this.labelMaintainingAgency.Size = new System.Drawing.Size(100, 13);
            this.labelMaintainingAgency.TabIndex = 4;
            this.labelMaintainingAgency.Text = "Maintaining Agency";
            // 
            // labelFoundationType
            // 
            this.labelFoundationType.AutoSize = true;
            this.labelFoundationType.Location = new System.Drawing.Point(31, 19);
            this.labelFoundationType.Name = "labelFoundationType";
            this.labelFoundationType.Size = new System.Drawing.Size(87, 13);
            this.labelFoundationType.TabIndex = 8;
            this.labelFoundationType.Text = "Foundation Type";
            // 
            // labelArmLength
            // 
            this.labelArmLength.AutoSize = true;
            this.labelArmLength.Location = new System.Drawing.Point(31, 44);
            this.labelArmLength.Name = "labelArmLength";
            this.labelArmLength.Size = new System.Drawing.Size(61, 13);
            this.labelArmLength.TabIndex = 10;
            this.labelArmLength.Text = "Arm Length";
            // 
            // textBoxNumberLuminaires
            // 
            this.textBoxNumberLuminaires.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxNumberLuminaires.Location = new System.Drawing.Point(146, 144);
            this.textBoxNumberLuminaires.Name = "textBoxNumberLuminaires";
            this.textBoxNumberLuminaires.Size = new System.Drawing.Size(148, 20);
            this.textBoxNumberLuminaires.TabIndex = 13;
            // 
            // labelNumberLuminaires
            // 
            this.labelNumberLuminaires.AutoSize = true;
            this.labelNumberLuminaires.Location = new System.Drawing.Point(31, 151);
            this.labelNumberLuminaires.Name = "labelNumberLuminaires";
            this.labelNumberLuminaires.Size = new System.Drawing.Size(65, 13);
            this.labelNumberLuminaires.TabIndex = 12;
            this.labelNumberLuminaires.Text = "# Luminares";
            // 
            // labelLuminaireType
            // 
            this.labelLuminaireType.AutoSize = true;
            this.labelLuminaireType.Location = new System.Drawing.Point(31, 176);
            this.labelLuminaireType.Name = "labelLuminaireType";
            this.labelLuminaireType.Size = new System.Drawing.Size(79, 13);
            this.labelLuminaireType.TabIndex = 14;
            this.labelLuminaireType.Text = "Luminaire Type";
            // 
            // textBoxLuminaireMakeModel
            // 
            this.textBoxLuminaireMakeModel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxLuminaireMakeModel.Location = new System.Drawing.Point(146, 194);
            this.textBoxLuminaireMakeModel.Name = "textBoxLuminaireMakeModel";
            this.textBoxLuminaireMakeModel.Size = new System.Drawing.Size(148, 20);
            this.textBoxLuminaireMakeModel.TabIndex = 17;
            // 
            // labelMakeModel
            // 
            this.labelMakeModel.AutoSize = true;
            this.labelMakeModel.Location = new System.Drawing.Point(31, 201);
            this.labelMakeModel.Name = "labelMakeModel";
            this.labelMakeModel.Size = new System.Drawing.Size(68, 13);
            this.labelMakeModel.TabIndex = 16;
            this.labelMakeModel.Text = "Make/Model";
            // 
            // textBoxLuminaireLumens
            // 
            this.textBoxLuminaireLumens.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxLuminaireLumens.Location = new System.Drawing.Point(146, 219);
            this.textBoxLuminaireLumens.Name = "textBoxLuminaireLumens";
            this.textBoxLuminaireLumens.Size = new System.Drawing.Size(148, 20);
            this.textBoxLuminaireLumens.TabIndex = 19;
            // 
            // labelLumens
            // 
            this.labelLumens.AutoSize = true;
            this.labelLumens.Location = new System.Drawing.Point(31, 226);
            this.labelLumens.Name = "labelLumens";
            this.labelLumens.Size = new System.Drawing.Size(44, 13);
            this.labelLumens.TabIndex = 18;
            this.labelLumens.Text = "Lumens";
            // 
            // labelIESDistribution
            // 
            this.labelIESDistribution.AutoSize = true;
            this.labelIESDistribution.Location = new System.Drawing.Point(31, 251);
            this.labelIESDistribution.Name = "labelIESDistribution";
            this.labelIESDistribution.Size = new System.Drawing.Size(79, 13);
            this.labelIESDistribution.TabIndex = 20;
            this.labelIESDistribution.Text = "IES Distribution";
            // 
            // labelCCT
            // 
            this.labelCCT.AutoSize = true;
            this.labelCCT.Location = new System.Drawing.Point(31, 276);
            this.labelCCT.Name = "labelCCT";
            this.labelCCT.Size = new System.Drawing.Size(44, 13);
            this.labelCCT.TabIndex = 22;
            this.labelCCT.Text = "CCT (K)";
            // 
            // labelMountingHeight
            // 
            this.labelMountingHeight.AutoSize = true;
            this.labelMountingHeight.Location = new System.Drawing.Point(31, 94);
            this.labelMountingHeight.Name = "labelMountingHeight";
            this.labelMountingHeight.Size = new System.Drawing.Size(85, 13);
            this.labelMountingHeight.TabIndex = 24;
            this.labelMountingHeight.Text = "Mounting Height";
            // 
            // textBoxLuminaireTilt
            // 
            this.textBoxLuminaireTilt.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxLuminaireTilt.Location = new System.Drawing.Point(146, 294);
            this.textBoxLuminaireTilt.Name = "textBoxLuminaireTilt";
            this.textBoxLuminaireTilt.Size = new System.Drawing.Size(148, 20);
            this.textBoxLuminaireTilt.TabIndex = 27;
            // 
            // labelTilt
            // 
            this.labelTilt.AutoSize = true;
            this.labelTilt.Location = new System.Drawing.Point(31, 301);
            this.labelTilt.Name = "labelTilt";
            this.labelTilt.Size = new System.Drawing.Size(48, 13);
            this.labelTilt.TabIndex = 26;
            this.labelTilt.Text = "Tilt (deg)";
            // 
            // textBoxLuminaireWattage
            // 
            this.textBoxLuminaireWattage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxLuminaireWattage.Location = new System.Drawing.Point(146, 319);
            this.textBoxLuminaireWattage.Name = "textBoxLuminaireWattage";
            this.textBoxLuminaireWattage.Size = new System.Drawing.Size(148, 20);
            this.textBoxLuminaireWattage.TabIndex = 29;
            // 
            // labelLuminaireWattage
            // 
            this.labelLuminaireWattage.AutoSize = true;
            this.labelLuminaireWattage.Location = new System.Drawing.Point(31, 326);
            this.labelLuminaireWattage.Name = "labelLuminaireWattage";
            this.labelLuminaireWattage.Size = new System.Drawing.Size(96, 13);
            this.labelLuminaireWattage.TabIndex = 28;
            this.labelLuminaireWattage.Text = "Luminaire Wattage";
            // 
            // textBoxLoadCenter
            // 
            this.textBoxLoadCenter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxLoadCenter.Location = new System.Drawing.Point(146, 370);
            this.textBoxLoadCenter.Name = "textBoxLoadCenter";
            this.textBoxLoadCenter.Size = new System.Drawing.Size(148, 20);
            this.textBoxLoadCenter.TabIndex = 31;
            // 
            // labelLoadCenterNumber
            // 
            this.labelLoadCenterNumber.AutoSize = true;
            this.labelLoadCenterNumber.Location = new System.Drawing.Point(31, 377);
            this.labelLoadCenterNumber.Name = "labelLoadCenterNumber";
            this.labelLoadCenterNumber.Size = new System.Drawing.Size(75, 13);
            this.labelLoadCenterNumber.TabIndex = 30;
            this.labelLoadCenterNumber.Text = "Load Center #";
            // 
            // textBoxCircuitNumber
            // 
            this.textBoxCircuitNumber.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxCircuitNumber.Location = new System.Drawing.Point(147, 395);
            this.textBoxCircuitNumber.Name = "textBoxCircuitNumber";
            this.textBoxCircuitNumber.Size = new System.Drawing.Size(148, 20);
            this.textBoxCircuitNumber.TabIndex = 33;
            // 
            // labelCircuitNumber
            // 
            this.labelCircuitNumber.AutoSize = true;
            this.labelCircuitNumber.Location = new System.Drawing.Point(31, 402);
            this.labelCircuitNumber.Name = "labelCircuitNumber";
            this.labelCircuitNumber.Size = new System.Drawing.Size(46, 13);
            this.labelCircuitNumber.TabIndex = 32;
            this.labelCircuitNumber.Text = "Circuit #";
            // 
            // checkBoxMaintainingAgency
            // 
            this.checkBoxMaintainingAgency.AutoSize = true;
            this.checkBoxMaintainingAgency.Location = new System.Drawing.Point(10, 426);
            this.checkBoxMaintainingAgency.Name = "checkBoxMaintainingAgency";
            this.checkBoxMaintainingAgency.Size = new System.Drawing.Size(15, 14);
            this.checkBoxMaintainingAgency.TabIndex = 4;
            this.checkBoxMaintainingAgency.UseVisualStyleBackColor = true;
            this.checkBoxMaintainingAgency.CheckedChanged += new System.EventHandler(this.checkBoxMaintainingAgency_CheckedChanged);
            // 
            // checkBoxLuminaireType
            // 
            this.checkBoxLuminaireType.AutoSize = true;
            this.checkBoxLuminaireType.Location = new System.Drawing.Point(10, 175);
            this.checkBoxLuminaireType.Name = "checkBoxLuminaireType";
            this.checkBoxLuminaireType.Size = new System.Drawing.Size(15, 14);
            this.checkBoxLuminaireType.TabIndex = 14;
            this.checkBoxLuminaireType.UseVisualStyleBackColor = true;
            this.checkBoxLuminaireType.CheckedChanged += new System.EventHandler(this.checkBoxLuminaireType_CheckedChanged);
            // 
            // checkBoxNumberLuminaires
            // 
            this.checkBoxNumberLuminaires.AutoSize = true;
            this.checkBoxNumberLuminaires.Location = new System.Drawing.Point(10, 150);
            this.checkBoxNumberLuminaires.Name = "checkBoxNumberLuminaires";
            this.checkBoxNumberLuminaires.Size = new System.Drawing.Size(15, 14);
            this.checkBoxNumberLuminaires.TabIndex = 12;
            this.checkBoxNumberLuminaires.UseVisualStyleBackColor = true;
            this.checkBoxNumberLuminaires.CheckedChanged += new System.EventHandler(this.checkBoxNumberLuminaires_CheckedChanged);
            // 
            // checkBoxArmLength
            // 
            this.checkBoxArmLength.AutoSize = true;
            this.checkBoxArmLength.Location = new System.Drawing.Point(10, 43);
            this.checkBoxArmLength.Name = "checkBoxArmLength";
            this.checkBoxArmLength.Size = new System.Drawing.Size(15, 14);
            this.checkBoxArmLength.TabIndex = 10;
            this.checkBoxArmLength.UseVisualStyleBackColor = true;
            this.checkBoxArmLength.CheckedChanged += new System.EventHandler(this.checkBoxArmLength_CheckedChanged);
            // 
            // checkBoxFoundationType
            // 
            this.checkBoxFoundationType.AutoSize = true;
            this.checkBoxFoundationType.Location = new System.Drawing.Point(10, 18);
            this.checkBoxFoundationType.Name = "checkBoxFoundationType";
            this.checkBoxFoundationType.Size = new System.Drawing.Size(15, 14);
            this.checkBoxFoundationType.TabIndex = 8;
            this.checkBoxFoundationType.UseVisualStyleBackColor = true;
            this.checkBoxFoundationType.CheckedChanged += new System.EventHandler(this.checkBoxFoundationType_CheckedChanged);
            // 
            // checkBoxLuminareCCT
            // 
            this.checkBoxLuminareCCT.AutoSize = true;
            this.checkBoxLuminareCCT.Location = new System.Drawing.Point(10, 275);
            this.checkBoxLuminareCCT.Name = "checkBoxLuminareCCT";
            this.checkBoxLuminareCCT.Size = new System.Drawing.Size(15, 14);
            this.checkBoxLuminareCCT.TabIndex = 22;
            this.checkBoxLuminareCCT.UseVisualStyleBackColor = true;
            this.checkBoxLuminareCCT.CheckedChanged += new System.EventHandler(this.checkBoxLuminareCCT_CheckedChanged);
            // 
            // checkBoxIESDistribution
            // 
            this.checkBoxIESDistribution.AutoSize = true;
            this.checkBoxIESDistribution.Location = new System.Drawing.Point(10, 250);
            this.checkBoxIESDistribution.Name = "checkBoxIESDistribution";
            this.checkBoxIESDistribution.Size = new System.Drawing.Size(15, 14);
            this.checkBoxIESDistribution.TabIndex = 20;
            this.checkBoxIESDistribution.UseVisualStyleBackColor = true;
            this.checkBoxIESDistribution.CheckedChanged += new System.EventHandler(this.checkBoxIESDistribution_CheckedChanged);
            // 
            // checkBoxLuminaireLumens
            // 
            this.checkBoxLuminaireLumens.AutoSize = true;
            this.checkBoxLuminaireLumens.Location = new System.Drawing.Point(10, 225);
            this.checkBoxLuminaireLumens.Name = "checkBoxLuminaireLumens";
            this.checkBoxLuminaireLumens.Size = new System.Drawing.Size(15, 14);
            this.checkBoxLuminaireLumens.TabIndex = 18;
            this.checkBoxLuminaireLumens.UseVisualStyleBackColor = true;
            this.checkBoxLuminaireLumens.CheckedChanged += new System.EventHandler(this.checkBoxLuminaireLumens_CheckedChanged);
            // 
            // checkBoxLuminaireMakeModel
            // 
            this.checkBoxLuminaireMakeModel.AutoSize = true;
            this.checkBoxLuminaireMakeModel.Location = new System.Drawing.Point(10, 200);
            this.checkBoxLuminaireMakeModel.Name = "checkBoxLuminaireMakeModel";
            this.checkBoxLuminaireMakeModel.Size = new System.Drawing.Size(15, 14);
            this.checkBoxLuminaireMakeModel.TabIndex = 16;
            this.checkBoxLuminaireMakeModel.UseVisualStyleBackColor = true;
            this.checkBoxLuminaireMakeModel.CheckedChanged += new System.EventHandler(this.checkBoxLuminaireMakeModel_CheckedChanged);
            // 
            // checkBoxLuminaireLoadCenter
            // 
            this.checkBoxLuminaireLoadCenter.AutoSize = true;
            this.checkBoxLuminaireLoadCenter.Location = new System.Drawing.Point(10, 376);
            this.checkBoxLuminaireLoadCenter.Name = "checkBoxLuminaireLoadCenter";
            this.checkBoxLuminaireLoadCenter.Size = new System.Drawing.Size(15, 14);
            this.checkBoxLuminaireLoadCenter.TabIndex = 30;
            this.checkBoxLuminaireLoadCenter.UseVisualStyleBackColor = true;
            this.checkBoxLuminaireLoadCenter.CheckedChanged += new System.EventHandler(this.checkBoxLuminaireLoadCenter_CheckedChanged);
            // 
            // checkBoxLuminaireWattage
            // 
            this.checkBoxLuminaireWattage.AutoSize = true;
            this.checkBoxLuminaireWattage.Location = new System.Drawing.Point(10, 325);
            this.checkBoxLuminaireWattage.Name = "checkBoxLuminaireWattage";
            this.checkBoxLuminaireWattage.Size = new System.Drawing.Size(15, 14);
            this.checkBoxLuminaireWattage.TabIndex = 28;
            this.checkBoxLuminaireWattage.UseVisualStyleBackColor = true;
            this.checkBoxLuminaireWattage.CheckedChanged += new System.EventHandler(this.checkBoxLuminaireWattage_CheckedChanged);
            // 
            // checkBoxLuminaireTilt
            // 
            this.checkBoxLuminaireTilt.AutoSize = true;
            this.checkBoxLuminaireTilt.Location = new System.Drawing.Point(10, 300);
            this.checkBoxLuminaireTilt.Name = "checkBoxLuminaireTilt";
            this.checkBoxLuminaireTilt.Size = new System.Drawing.Size(15, 14);
            this.checkBoxLuminaireTilt.TabIndex = 26;
            this.checkBoxLuminaireTilt.UseVisualStyleBackColor = true;
            this.checkBoxLuminaireTilt.CheckedChanged += new System.EventHandler(this.checkBoxLuminaireTilt_CheckedChanged);
            // 
            // checkBoxMountingHeight
            // 
            this.checkBoxMountingHeight.AutoSize = true;
            this.checkBoxMountingHeight.Location = new System.Drawing.Point(10, 93);
            this.checkBoxMountingHeight.Name = "checkBoxMountingHeight";
            this.checkBoxMountingHeight.Size = new System.Drawing.Size(15, 14);
            this.checkBoxMountingHeight.TabIndex = 24;
            this.checkBoxMountingHeight.UseVisualStyleBackColor = true;
            this.checkBoxMountingHeight.CheckedChanged += new System.EventHandler(this.checkBoxMountingHeight_CheckedChanged);
            // 
            // checkBoxCircuitNumber
            // 
            this.checkBoxCircuitNumber.AutoSize = true;
            this.checkBoxCircuitNumber.Location = new System.Drawing.Point(10, 401);
            this.checkBoxCircuitNumber.Name = "checkBoxCircuitNumber";
            this.checkBoxCircuitNumber.Size = new System.Drawing.Size(15, 14);
            this.checkBoxCircuitNumber.TabIndex = 32;
            this.checkBoxCircuitNumber.UseVisualStyleBackColor = true;
            this.checkBoxCircuitNumber.CheckedChanged += new System.EventHandler(this.checkBoxCircuitNumber_CheckedChanged);
            // 
            // buttonSelectAll
            // 
            this.buttonSelectAll.Location = new System.Drawing.Point(7, 464);
            this.buttonSelectAll.Name = "buttonSelectAll";
            this.buttonSelectAll.Size = new System.Drawing.Size(75, 25);
            this.buttonSelectAll.TabIndex = 34;
            this.buttonSelectAll.Text = "Select All";
            this.buttonSelectAll.UseVisualStyleBackColor = true;
            this.buttonSelectAll.Click += new System.EventHandler(this.buttonSelectAll_Click);
            // 
            // buttonSelectNone
            // 
            this.buttonSelectNone.Location = new System.Drawing.Point(88, 464);
            this.buttonSelectNone.Name = "buttonSelectNone";
            this.buttonSelectNone.Size = new System.Drawing.Size(75, 25);
            this.buttonSelectNone.TabIndex = 35;
            this.buttonSelectNone.Text = "Select None";
            this.buttonSelectNone.UseVisualStyleBackColor = true;
            this.buttonSelectNone.Click += new System.EventHandler(this.buttonSelectNone_Click);
            // 
            // buttonCommit
            // 
            this.buttonCommit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCommit.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonCommit.Location = new System.Drawing.Point(139, 505);
            this.buttonCommit.Name = "buttonCommit";
            this.buttonCommit.Size = new System.Drawing.Size(75, 23);
            this.buttonCommit.TabIndex = 36;
            this.buttonCommit.Text = "OK";
            this.buttonCommit.UseVisualStyleBackColor = true;
            this.buttonCommit.Click += new System.EventHandler(this.buttonCommit_Click);
            // 
            // Cancel
            // 
            this.Cancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Cancel.Location = new System.Drawing.Point(220, 505);
            this.Cancel.Name = "Cancel";
            this.Cancel.Size = new System.Drawing.Size(75, 23);
            this.Cancel.TabIndex = 37;
            this.Cancel.Text = "Cancel";
            this.Cancel.UseVisualStyleBackColor = true;
            // 
            // checkBoxArmRise
            // 
            this.checkBoxArmRise.AutoSize = true;
            this.checkBoxArmRise.Location = new System.Drawing.Point(10, 68);
            this.checkBoxArmRise.Name = "checkBoxArmRise";
            this.checkBoxArmRise.Size = new System.Drawing.Size(15, 14);
            this.checkBoxArmRise.TabIndex = 59;
            this.checkBoxArmRise.UseVisualStyleBackColor = true;
            this.checkBoxArmRise.CheckedChanged += new System.EventHandler(this.checkBoxArmRise_CheckedChanged);
            // 
            // labelArmRise
            // 
            this.labelArmRise.AutoSize = true;
            this.labelArmRise.Location = new System.Drawing.Point(31, 69);
            this.labelArmRise.Name = "labelArmRise";
            this.labelArmRise.Size = new System.Drawing.Size(49, 13);
            this.labelArmRise.TabIndex = 60;
            this.labelArmRise.Text = "Arm Rise";
            // 
            // checkBoxLuminaireVoltage
            // 
            this.checkBoxLuminaireVoltage.AutoSize = true;
            this.checkBoxLuminaireVoltage.Location = new System.Drawing.Point(10, 352);
            this.checkBoxLuminaireVoltage.Name = "checkBoxLuminaireVoltage";
            this.checkBoxLuminaireVoltage.Size = new System.Drawing.Size(15, 14);
            this.checkBoxLuminaireVoltage.TabIndex = 62;
            this.checkBoxLuminaireVoltage.UseVisualStyleBackColor = true;
            this.checkBoxLuminaireVoltage.CheckedChanged += new System.EventHandler(this.checkBoxLuminaireVoltage_CheckedChanged);
            // 
            // labelLuminaireVoltage
            // 
            this.labelLuminaireVoltage.AutoSize = true;
            this.labelLuminaireVoltage.Location = new System.Drawing.Point(31, 353);
            this.labelLuminaireVoltage.Name = "labelLuminaireVoltage";
            this.labelLuminaireVoltage.Size = new System.Drawing.Size(91, 13);
            this.labelLuminaireVoltage.TabIndex = 63;
            this.labelLuminaireVoltage.Text = "Luminaire Voltage";
            // 
            // comboBoxFoundationType
            // 
            this.comboBoxFoundationType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxFoundationType.FormattingEnabled = true;
            this.comboBoxFoundationType.Items.AddRange(new object[] {
            "Shaft",
            "Spread Footing",
            "Barrier-SpreadFoot",
            "Barrier-Cylindrical",
            "Barrier-BridgeDeck",
            "PedestalMount",
            "ProjectSpecific"});
            this.comboBoxFoundationType.Location = new System.Drawing.Point(145, 11);
            this.comboBoxFoundationType.Name = "comboBoxFoundationType";
            this.comboBoxFoundationType.Size = new System.Drawing.Size(147, 21);
            this.comboBoxFoundationType.TabIndex = 65;
            // 
            // comboBoxArmLength
            // 
            this.comboBoxArmLength.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxArmLength.FormattingEnabled = true;
            this.comboBoxArmLength.Items.AddRange(new object[] {
            "0'",
            "8'",
            "10'",
            "12'",
            "15'",
            "16'"});
            this.comboBoxArmLength.Location = new System.Drawing.Point(145, 36);
            this.comboBoxArmLength.Name = "comboBoxArmLength";
            this.comboBoxArmLength.Size = new System.Drawing.Size(147, 21);
            this.comboBoxArmLength.TabIndex = 66;
            // 
            // comboBoxArmRise
            // 
            this.comboBoxArmRise.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxArmRise.FormattingEnabled = true;
            this.comboBoxArmRise.Items.AddRange(new object[] {
            "0'",
            "3'",
            "5'-6\"",
            "15'"});
            this.comboBoxArmRise.Location = new System.Drawing.Point(145, 61);
            this.comboBoxArmRise.Name = "comboBoxArmRise";
            this.comboBoxArmRise.Size = new System.Drawing.Size(147, 21);
            this.comboBoxArmRise.TabIndex = 67;
            // 
            // comboBoxMountingHeight
            // 
            this.comboBoxMountingHeight.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxMountingHeight.FormattingEnabled = true;
            this.comboBoxMountingHeight.Items.AddRange(new object[] {
            "20'",
            "25'",
            "30'",
            "35'",
            "40'",
            "45'",
            "50'"});
            this.comboBoxMountingHeight.Location = new System.Drawing.Point(146, 86);
            this.comboBoxMountingHeight.Name = "comboBoxMountingHeight";
            this.comboBoxMountingHeight.Size = new System.Drawing.Size(147, 21);
            this.comboBoxMountingHeight.TabIndex = 68;
            // 
            // comboBoxLuminaireType
            // 
            this.comboBoxLuminaireType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxLuminaireType.FormattingEnabled = true;
            this.comboBoxLuminaireType.Items.AddRange(new object[] {
            "Conventional",
            "HighMast",
            "Underdeck",
            "Wildlife",
            "Sign"});
            this.comboBoxLuminaireType.Location = new System.Drawing.Point(147, 168);
            this.comboBoxLuminaireType.Name = "comboBoxLuminaireType";
            this.comboBoxLuminaireType.Size = new System.Drawing.Size(147, 21);
            this.comboBoxLuminaireType.TabIndex = 69;
            // 
            // comboBoxIESDistribution
            // 
            this.comboBoxIESDistribution.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxIESDistribution.FormattingEnabled = true;
            this.comboBoxIESDistribution.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4",
            "5"});
            this.comboBoxIESDistribution.Location = new System.Drawing.Point(147, 243);
            this.comboBoxIESDistribution.Name = "comboBoxIESDistribution";
            this.comboBoxIESDistribution.Size = new System.Drawing.Size(147, 21);
            this.comboBoxIESDistribution.TabIndex = 70;
            // 
            // comboBoxCCT
            // 
            this.comboBoxCCT.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxCCT.FormattingEnabled = true;
            this.comboBoxCCT.Items.AddRange(new object[] {
            "2200",
            "2700",
            "3000",
            "4000",
            "5000",
            "Wildlife"});
            this.comboBoxCCT.Location = new System.Drawing.Point(147, 268);
            this.comboBoxCCT.Name = "comboBoxCCT";
            this.comboBoxCCT.Size = new System.Drawing.Size(147, 21);
            this.comboBoxCCT.TabIndex = 71;
            // 
            // comboBoxVoltage
            // 
            this.comboBoxVoltage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxVoltage.FormattingEnabled = true;
            this.comboBoxVoltage.Items.AddRange(new object[] {
            "120",
            "240",
            "480"});
            this.comboBoxVoltage.Location = new System.Drawing.Point(147, 345);
            this.comboBoxVoltage.Name = "comboBoxVoltage";
            this.comboBoxVoltage.Size = new System.Drawing.Size(147, 21);
            this.comboBoxVoltage.TabIndex = 72;
            // 
            // checkBoxLuminaireAngle
            // 
            this.checkBoxLuminaireAngle.AutoSize = true;
            this.checkBoxLuminaireAngle.Location = new System.Drawing.Point(9, 118);
            this.checkBoxLuminaireAngle.Name = "checkBoxLuminaireAngle";
            this.checkBoxLuminaireAngle.Size = new System.Drawing.Size(15, 14);
            this.checkBoxLuminaireAngle.TabIndex = 73;
            this.checkBoxLuminaireAngle.UseVisualStyleBackColor = true;
            this.checkBoxLuminaireAngle.CheckedChanged += new System.EventHandler(this.checkBoxLuminaireAngle_CheckedChanged);
            // 
            // textBoxLuminaireAngle
            // 
            this.textBoxLuminaireAngle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxLuminaireAngle.Location = new System.Drawing.Point(145, 112);
            this.textBoxLuminaireAngle.Name = "textBoxLuminaireAngle";
            this.textBoxLuminaireAngle.Size = new System.Drawing.Size(148, 20);
            this.textBoxLuminaireAngle.TabIndex = 75;
            // 
            // labelLuminaireAngle
            // 
            this.labelLuminaireAngle.AutoSize = true;
            this.labelLuminaireAngle.Location = new System.Drawing.Point(30, 119);
            this.labelLuminaireAngle.Name = "labelLuminaireAngle";
            this.labelLuminaireAngle.Size = new System.Drawing.Size(82, 13);
            this.labelLuminaireAngle.TabIndex = 74;
            this.labelLuminaireAngle.Text = "Luminaire Angle";
            // 
            // FormBulkLightPole
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.CancelButton = this.Cancel;
            this.ClientSize = new System.Drawing.Size(318, 534);
            this.ControlBox = false;
            this.Controls.Add(this.checkBoxLuminaireAngle);
            this.Controls.Add(this.textBoxLuminaireAngle);
            this.Controls.Add(this.labelLuminaireAngle);
            this.Controls.Add(this.comboBoxVoltage);
            this.Controls.Add(this.comboBoxCCT);
            this.Controls.Add(this.comboBoxIESDistribution);
            this.Controls.Add(this.comboBoxLuminaireType);
            this.Controls.Add(this.comboBoxMountingHeight);
            this.Controls.Add(this.comboBoxArmRise);
            this.Controls.Add(this.comboBoxArmLength);
            this.Controls.Add(this.comboBoxFoundationType);
            this.Controls.Add(this.checkBoxLuminaireVoltage);
            this.Controls.Add(this.labelLuminaireVoltage);
            this.Controls.Add(this.checkBoxArmRise);
            this.Controls.Add(this.labelArmRise);
            this.Controls.Add(this.Cancel);
            this.Controls.Add(this.buttonCommit);
            this.Controls.Add(this.buttonSelectNone);
            this.Controls.Add(this.buttonSelectAll);
            this.Controls.Add(this.checkBoxCircuitNumber);
            this.Controls.Add(this.checkBoxLuminaireLoadCenter);
            this.Controls.Add(this.checkBoxLuminaireWattage);
            this.Controls.Add(this.checkBoxLuminaireTilt);
            this.Controls.Add(this.checkBoxMountingHeight);
            this.Controls.Add(this.checkBoxLuminareCCT);
            this.Controls.Add(this.checkBoxIESDistribution);
            this.Controls.Add(this.checkBoxLuminaireLumens);
            this.Controls.Add(this.checkBoxLuminaireMakeModel);
            this.Controls.Add(this.checkBoxLuminaireType);
            this.Controls.Add(this.checkBoxNumberLuminaires);
            this.Controls.Add(this.checkBoxArmLength);
            this.Controls.Add(this.checkBoxFoundationType);
            this.Controls.Add(this.checkBoxMaintainingAgency);
            this.Controls.Add(this.textBoxCircuitNumber);
            this.Controls.Add(this.labelCircuitNumber);
            this.Controls.Add(this.textBoxLoadCenter);
            this.Controls.Add(this.labelLoadCenterNumber);
            this.Controls.Add(this.textBoxLuminaireWattage);
            this.Controls.Add(this.labelLuminaireWattage);
            this.Controls.Add(this.textBoxLuminaireTilt);
            this.Controls.Add(this.labelTilt);
            this.Controls.Add(this.labelMountingHeight);
            this.Controls.Add(this.labelCCT);
            this.Controls.Add(this.labelIESDistribution);
            this.Controls.Add(this.textBoxLuminaireLumens);
            this.Controls.Add(this.labelLumens);
            this.Controls.Add(this.textBoxLuminaireMakeModel);
            this.Controls.Add(this.labelMakeModel);
            this.Controls.Add(this.labelLuminaireType);
            this.Controls.Add(this.textBoxNumberLuminaires);
            this.Controls.Add(this.labelNumberLuminaires);
            this.Controls.Add(this.labelArmLength);
            this.Controls.Add(this.labelFoundationType);
            this.Controls.Add(this.textBoxMaintainingAgency);
            this.Controls.Add(this.labelMaintainingAgency);
            this.MaximizeBox = false;
            this.MinimumSize = new System.Drawing.Size(320, 550);
            this.Name = "FormBulkLightPole";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "Bulk Light Pole Data";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.TextBox textBoxMaintainingAgency;
        private System.Windows.Forms.Label labelMaintainingAgency;
        private System.Windows.Forms.Label labelFoundationType;
        private System.Windows.Forms.Label labelArmLength;
        private System.Windows.Forms.TextBox textBoxNumberLuminaires;
        private System.Windows.Forms.Label labelNumberLuminaires;
        private System.Windows.Forms.Label labelLuminaireType;
        private System.Windows.Forms.TextBox textBoxLuminaireMakeModel;
        private System.Windows.Forms.Label labelMakeModel;
        private System.Windows.Forms.TextBox textBoxLuminaireLumens;
        private System.Windows.Forms.Label labelLumens;
        private System.Windows.Forms.Label labelIESDistribution;
        private System.Windows.Forms.Label labelCCT;
        private System.Windows.Forms.Label labelMountingHeight;
        private System.Windows.Forms.TextBox textBoxLuminaireTilt;
        private System.Windows.Forms.Label labelTilt;
        private System.Windows.Forms.TextBox textBoxLuminaireWattage;
        private System.Windows.Forms.Label labelLuminaireWattage;
        private System.Windows.Forms.TextBox textBoxLoadCenter;
        private System.Windows.Forms.Label labelLoadCenterNumber;
        private System.Windows.Forms.TextBox textBoxCircuitNumber;
        private System.Windows.Forms.Label labelCircuitNumber;
        private System.Windows.Forms.CheckBox checkBoxMaintainingAgency;
        private System.Windows.Forms.CheckBox checkBoxLuminaireType;
        private System.Windows.Forms.CheckBox checkBoxNumberLuminaires;
        private System.Windows.Forms.CheckBox checkBoxArmLength;
        private System.Windows.Forms.CheckBox checkBoxFoundationType;
        private System.Windows.Forms.CheckBox checkBoxLuminareCCT;
        private System.Windows.Forms.CheckBox checkBoxIESDistribution;
        private System.Windows.Forms.CheckBox checkBoxLuminaireLumens;
        private System.Windows.Forms.CheckBox checkBoxLuminaireMakeModel;
        private System.Windows.Forms.CheckBox checkBoxLuminaireLoadCenter;
        private System.Windows.Forms.CheckBox checkBoxLuminaireWattage;
        private System.Windows.Forms.CheckBox checkBoxLuminaireTilt;
        private System.Windows.Forms.CheckBox checkBoxMountingHeight;
        private System.Windows.Forms.CheckBox checkBoxCircuitNumber;
        private System.Windows.Forms.Button buttonSelectAll;
        private System.Windows.Forms.Button buttonSelectNone;
        private System.Windows.Forms.Button buttonCommit;
        private System.Windows.Forms.Button Cancel;
        private System.Windows.Forms.CheckBox checkBoxArmRise;
        private System.Windows.Forms.Label labelArmRise;
        private System.Windows.Forms.CheckBox checkBoxLuminaireVoltage;
        private System.Windows.Forms.Label labelLuminaireVoltage;
        private System.Windows.Forms.ComboBox comboBoxFoundationType;
        private System.Windows.Forms.ComboBox comboBoxArmLength;
        private System.Windows.Forms.ComboBox comboBoxArmRise;
        private System.Windows.Forms.ComboBox comboBoxMountingHeight;
        private System.Windows.Forms.ComboBox comboBoxLuminaireType;
        private System.Windows.Forms.ComboBox comboBoxIESDistribution;
        private System.Windows.Forms.ComboBox comboBoxCCT;
        private System.Windows.Forms.ComboBox comboBoxVoltage;
        private System.Windows.Forms.CheckBox checkBoxLuminaireAngle;
        private System.Windows.Forms.TextBox textBoxLuminaireAngle;
        private System.Windows.Forms.Label labelLuminaireAngle;
    }
}

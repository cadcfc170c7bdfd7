namespace PayItemEditor
{
    partial class PayItemEditorForm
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.dataGridViewPayItems = new System.Windows.Forms.DataGridView();
            this.payItemIdDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.payItemDescriptionDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.groupIdDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.unitOfMeasureDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.computeMethodDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.computeMethod3DDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.computeMethodDescriptionDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.payItemDisplayDataBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.buttonClose = new System.Windows.Forms.Button();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.openToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.adminToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loginToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.buttonSave = new System.Windows.Forms.Button();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.groupBoxPayItem = new System.Windows.Forms.GroupBox();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.buttonAccept = new System.Windows.Forms.Button();
            this.textBoxPayItemId3 = new System.Windows.Forms.TextBox();
            this.textBoxPayItemId2 = new System.Windows.Forms.TextBox();
            this.buttonAdd = new System.Windows.Forms.Button();
            this.label7 = new System.Windows.Forms.Label();
            this.comboBoxComputeMethodDescription = new System.Windows.Forms.ComboBox();
            this.label6 = new System.Windows.Forms.Label();
            this.comboBoxComputeMethod3D = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.comboBoxComputeMethod = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.comboBoxUnitOfMeasure = new System.Windows.Forms.ComboBox();
            this.comboBoxGroupId = new System.Windows.Forms.ComboBox();
            this.textBoxPayItemDescription = new System.Windows.Forms.TextBox();
            this.textBoxPayItemId1 = new System.Windows.Forms.TextBox();
            this.contextMenuStripFile = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.contextMenuStripPayItems = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.editToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deleteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.label8 = new System.Windows.Forms.Label();
            this.labelNumPayItems = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewPayItems)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.payItemDisplayDataBindingSource)).BeginInit();
            this.groupBox1.SuspendLayout();
            this.menuStrip1.SuspendLayout();
            this.groupBoxPayItem.SuspendLayout();
            this.contextMenuStripPayItems.SuspendLayout();
            this.SuspendLayout();
            // 
            // dataGridViewPayItems
            // 
            this.dataGridViewPayItems.AllowUserToAddRows = false;
            this.dataGridViewPayItems.AllowUserToDeleteRows = false;
            this.dataGridViewPayItems.AllowUserToResizeRows = false;
            this.dataGridViewPayItems.AutoGenerateColumns = false;
            this.dataGridViewPayItems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewPayItems.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.payItemIdDataGridViewTextBoxColumn,
            this.payItemDescriptionDataGridViewTextBoxColumn,
            this.groupIdDataGridViewTextBoxColumn,
            this.unitOfMeasureDataGridViewTextBoxColumn,
            this.computeMethodDataGridViewTextBoxColumn,
            this.computeMethod3DDataGridViewTextBoxColumn,
            this.computeMethodDescriptionDataGridViewTextBoxColumn});
            this.dataGridViewPayItems.DataSource = this.payItemDisplayDataBindingSource;
            this.dataGridViewPayItems.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewPayItems.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dataGridViewPayItems.Location = new System.Drawing.Point(3, 16);
            this.dataGridViewPayItems.MultiSelect = false;
            this.dataGridViewPayItems.Name = "dataGridViewPayItems";
            this.dataGridViewPayItems.ReadOnly = true;
            this.dataGridViewPayItems.RowHeadersVisible = false;
            this.dataGridViewPayItems.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridViewPayItems.Size = new System.Drawing.Size(1354, 544);
            this.dataGridViewPayItems.TabIndex = 0;
            this.dataGridViewPayItems.MouseClick += new System.Windows.Forms.MouseEventHandler(this.dataGridViewPayItems_MouseClick);
            // 
            // payItemIdDataGridViewTextBoxColumn
            // 
            this.payItemIdDataGridViewTextBoxColumn.DataPropertyName = "PayItemId";
            this.payItemIdDataGridViewTextBoxColumn.HeaderText = "PayItem Id";
            this.payItemIdDataGridViewTextBoxColumn.Name = "payItemIdDataGridViewTextBoxColumn";
            this.payItemIdDataGridViewTextBoxColumn.ReadOnly = true;
            this.payItemIdDataGridViewTextBoxColumn.Width = 80;
            // 
            // payItemDescriptionDataGridViewTextBoxColumn
            // 
            this.payItemDescriptionDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.payItemDescriptionDataGridViewTextBoxColumn.DataPropertyName = "PayItemDescription";
            this.payItemDescriptionDataGridViewTextBoxColumn.HeaderText = "PayItem Description";
            this.payItemDescriptionDataGridViewTextBoxColumn.Name = "payItemDescriptionDataGridViewTextBoxColumn";
            this.payItemDescriptionDataGridViewTextBoxColumn.ReadOnly = true;
            // 
            // groupIdDataGridViewTextBoxColumn
            // 
            this.groupIdDataGridViewTextBoxColumn.DataPropertyName = "GroupId";
            this.groupIdDataGridViewTextBoxColumn.HeaderText = "Group Id";
            this.groupIdDataGridViewTextBoxColumn.Name = "groupIdDataGridViewTextBoxColumn";
            this.groupIdDataGridViewTextBoxColumn.ReadOnly = true;
            this.groupIdDataGridViewTextBoxColumn.Width = 75;
            // 
            // unitOfMeasureDataGridViewTextBoxColumn
            // 
            this.unitOfMeasureDataGridViewTextBoxColumn.DataPropertyName = "UnitOfMeasure";
            this.unitOfMeasureDataGridViewTextBoxColumn.HeaderText = "Units";
            this.unitOfMeasureDataGridViewTextBoxColumn.Name = "unitOfMeasureDataGridViewTextBoxColumn";
            this.unitOfMeasureDataGridViewTextBoxColumn.ReadOnly = true;
            this.unitOfMeasureDataGridViewTextBoxColumn.Width = 50;
            // 
            // computeMethodDataGridViewTextBoxColumn
            // 
            this.computeMethodDataGridViewTextBoxColumn.DataPropertyName = "ComputeMethod";
            this.computeMethodDataGridViewTextBoxColumn.HeaderText = "Compute Method";
            this.computeMethodDataGridViewTextBoxColumn.Name = "computeMethodDataGridViewTextBoxColumn";
            this.computeMethodDataGridViewTextBoxColumn.ReadOnly = true;
            this.computeMethodDataGridViewTextBoxColumn.Width = 250;
            // 
            // computeMethod3DDataGridViewTextBoxColumn
            // 
            this.computeMethod3DDataGridViewTextBoxColumn.DataPropertyName = "ComputeMethod3D";
            this.computeMethod3DDataGridViewTextBoxColumn.HeaderText = "Compute Method 3D";
            this.computeMethod3DDataGridViewTextBoxColumn.Name = "computeMethod3DDataGridViewTextBoxColumn";
            this.computeMethod3DDataGridViewTextBoxColumn.ReadOnly = true;
            this.computeMethod3DDataGridViewTextBoxColumn.Width = 250;
            // 
            // computeMethodDescriptionDataGridViewTextBoxColumn
            // 
            this.computeMethodDescriptionDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.computeMethodDescriptionDataGridViewTextBoxColumn.DataPropertyName = "ComputeMethodDescription";
            this.computeMethodDescriptionDataGridViewTextBoxColumn.HeaderText = "Compute Method Description";
            this.computeMethodDescriptionDataGridViewTextBoxColumn.Name = "computeMethodDescriptionDataGridViewTextBoxColumn";
            this.computeMethodDescriptionDataGridViewTextBoxColumn.ReadOnly = true;
            // 
            // payItemDisplayDataBindingSource
            // 
            this.payItemDisplayDataBindingSource.DataSource = typeof(PayItemEditor.PayItemDisplayData);
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.dataGridViewPayItems);
            this.groupBox1.Location = new System.Drawing.Point(12, 157);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(1360, 563);
            this.groupBox1.TabIndex = 2;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Project Specific Pay Items";
            // 
            // buttonClose
            // 
            this.buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonClose.Location = new System.Drawing.Point(1297, 726);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 4;
            this.buttonClose.Text = "Close";
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.adminToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(1384, 24);
            this.menuStrip1.TabIndex = 3;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.openToolStripMenuItem,
            this.saveToolStripMenuItem,
            this.exitToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.fileToolStripMenuItem.Text = "File";
            // 
            // openToolStripMenuItem
            // 
            this.openToolStripMenuItem.Name = "openToolStripMenuItem";
            this.openToolStripMenuItem.Size = new System.Drawing.Size(103, 22);
            this.openToolStripMenuItem.Text = "Open";
            this.openToolStripMenuItem.Visible = false;
            this.openToolStripMenuItem.Click += new System.EventHandler(this.openToolStripMenuItem_Click);
            // 
            // saveToolStripMenuItem
            // 
            this.saveToolStripMenuItem.Name = "saveToolStripMenuItem";
            this.saveToolStripMenuItem.Size = new System.Drawing.Size(103, 22);
            this.saveToolStripMenuItem.Text = "Save";
            this.saveToolStripMenuItem.Click += new System.EventHandler(this.buttonSave_Click);
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new System.Drawing.Size(103, 22);
            this.exitToolStripMenuItem.Text = "Exit";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // adminToolStripMenuItem
            // 
            this.adminToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.loginToolStripMenuItem});
            this.adminToolStripMenuItem.Name = "adminToolStripMenuItem";
            this.adminToolStripMenuItem.Size = new System.Drawing.Size(55, 20);
            this.adminToolStripMenuItem.Text = "Admin";
            // 
            // loginToolStripMenuItem
            // 
            this.loginToolStripMenuItem.Name = "loginToolStripMenuItem";
            this.loginToolStripMenuItem.Size = new System.Drawing.Size(104, 22);
            this.loginToolStripMenuItem.Text = "Login";
            this.loginToolStripMenuItem.Click += new System.EventHandler(this.loginToolStripMenuItem_Click);
            // 
            // buttonSave
            // 
            this.buttonSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonSave.Location = new System.Drawing.Point(1216, 726);
            this.buttonSave.Name = "buttonSave";
            this.buttonSave.Size = new System.Drawing.Size(75, 23);
            this.buttonSave.TabIndex = 3;
            this.buttonSave.Text = "Save";
            this.buttonSave.UseVisualStyleBackColor = true;
            this.buttonSave.Click += new System.EventHandler(this.buttonSave_Click);
            // 
            // saveFileDialog1
            // 
            this.saveFileDialog1.FileName = "ProjectSpecificPayItems.xml";
            this.saveFileDialog1.Filter = "XML Files|*.xml";
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.Filter = "XML Files|*.xml";
            // 
            // groupBoxPayItem
            // 
            this.groupBoxPayItem.Controls.Add(this.buttonCancel);
            this.groupBoxPayItem.Controls.Add(this.buttonAccept);
            this.groupBoxPayItem.Controls.Add(this.textBoxPayItemId3);
            this.groupBoxPayItem.Controls.Add(this.textBoxPayItemId2);
            this.groupBoxPayItem.Controls.Add(this.buttonAdd);
            this.groupBoxPayItem.Controls.Add(this.label7);
            this.groupBoxPayItem.Controls.Add(this.comboBoxComputeMethodDescription);
            this.groupBoxPayItem.Controls.Add(this.label6);
            this.groupBoxPayItem.Controls.Add(this.comboBoxComputeMethod3D);
            this.groupBoxPayItem.Controls.Add(this.label5);
            this.groupBoxPayItem.Controls.Add(this.comboBoxComputeMethod);
            this.groupBoxPayItem.Controls.Add(this.label4);
            this.groupBoxPayItem.Controls.Add(this.label3);
            this.groupBoxPayItem.Controls.Add(this.label2);
            this.groupBoxPayItem.Controls.Add(this.label1);
            this.groupBoxPayItem.Controls.Add(this.comboBoxUnitOfMeasure);
            this.groupBoxPayItem.Controls.Add(this.comboBoxGroupId);
            this.groupBoxPayItem.Controls.Add(this.textBoxPayItemDescription);
            this.groupBoxPayItem.Controls.Add(this.textBoxPayItemId1);
            this.groupBoxPayItem.Location = new System.Drawing.Point(15, 28);
            this.groupBoxPayItem.Name = "groupBoxPayItem";
            this.groupBoxPayItem.Size = new System.Drawing.Size(1357, 123);
            this.groupBoxPayItem.TabIndex = 1;
            this.groupBoxPayItem.TabStop = false;
            this.groupBoxPayItem.Text = "Add Pay Item";
            // 
            // buttonCancel
            // 
            this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonCancel.Location = new System.Drawing.Point(681, 88);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 15;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // buttonAccept
            // 
            this.buttonAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonAccept.Enabled = false;
            this.buttonAccept.Location = new System.Drawing.Point(600, 88);
            this.buttonAccept.Name = "buttonAccept";
            this.buttonAccept.Size = new System.Drawing.Size(75, 23);
            this.buttonAccept.TabIndex = 14;
            this.buttonAccept.Text = "Accept";
            this.buttonAccept.UseVisualStyleBackColor = true;
            this.buttonAccept.Visible = false;
            this.buttonAccept.Click += new System.EventHandler(this.buttonAccept_Click);
            // 
            // textBoxPayItemId3
            // 
            this.textBoxPayItemId3.Location = new System.Drawing.Point(195, 19);
            this.textBoxPayItemId3.MaxLength = 3;
            this.textBoxPayItemId3.Name = "textBoxPayItemId3";
            this.textBoxPayItemId3.Size = new System.Drawing.Size(35, 20);
            this.textBoxPayItemId3.TabIndex = 3;
            // 
            // textBoxPayItemId2
            // 
            this.textBoxPayItemId2.Location = new System.Drawing.Point(154, 19);
            this.textBoxPayItemId2.MaxLength = 3;
            this.textBoxPayItemId2.Name = "textBoxPayItemId2";
            this.textBoxPayItemId2.Size = new System.Drawing.Size(35, 20);
            this.textBoxPayItemId2.TabIndex = 2;
            this.textBoxPayItemId2.TextChanged += new System.EventHandler(this.textBoxPayItemId2_TextChanged);
            // 
            // buttonAdd
            // 
            this.buttonAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonAdd.Location = new System.Drawing.Point(600, 88);
            this.buttonAdd.Name = "buttonAdd";
            this.buttonAdd.Size = new System.Drawing.Size(75, 23);
            this.buttonAdd.TabIndex = 10;
            this.buttonAdd.Text = "Add";
            this.buttonAdd.UseVisualStyleBackColor = true;
            this.buttonAdd.Click += new System.EventHandler(this.buttonAdd_Click);
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(878, 64);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(147, 13);
            this.label7.TabIndex = 13;
            this.label7.Text = "Compute Method Description:";
            // 
            // comboBoxComputeMethodDescription
            // 
            this.comboBoxComputeMethodDescription.FormattingEnabled = true;
            this.comboBoxComputeMethodDescription.ItemHeight = 13;
            this.comboBoxComputeMethodDescription.Location = new System.Drawing.Point(1031, 61);
            this.comboBoxComputeMethodDescription.Name = "comboBoxComputeMethodDescription";
            this.comboBoxComputeMethodDescription.Size = new System.Drawing.Size(320, 21);
            this.comboBoxComputeMethodDescription.TabIndex = 9;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(438, 64);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(108, 13);
            this.label6.TabIndex = 11;
            this.label6.Text = "Compute Method 3D:";
            // 
            // comboBoxComputeMethod3D
            // 
            this.comboBoxComputeMethod3D.FormattingEnabled = true;
            this.comboBoxComputeMethod3D.ItemHeight = 13;
            this.comboBoxComputeMethod3D.Location = new System.Drawing.Point(552, 61);
            this.comboBoxComputeMethod3D.Name = "comboBoxComputeMethod3D";
            this.comboBoxComputeMethod3D.Size = new System.Drawing.Size(320, 21);
            this.comboBoxComputeMethod3D.TabIndex = 8;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(6, 64);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(91, 13);
            this.label5.TabIndex = 9;
            this.label5.Text = "Compute Method:";
            // 
            // comboBoxComputeMethod
            // 
            this.comboBoxComputeMethod.FormattingEnabled = true;
            this.comboBoxComputeMethod.ItemHeight = 13;
            this.comboBoxComputeMethod.Location = new System.Drawing.Point(103, 61);
            this.comboBoxComputeMethod.Name = "comboBoxComputeMethod";
            this.comboBoxComputeMethod.Size = new System.Drawing.Size(329, 21);
            this.comboBoxComputeMethod.TabIndex = 7;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(1149, 23);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(85, 13);
            this.label4.TabIndex = 7;
            this.label4.Text = "Unit of Measure:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(974, 22);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(51, 13);
            this.label3.TabIndex = 6;
            this.label3.Text = "Group Id:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(259, 21);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(107, 13);
            this.label2.TabIndex = 5;
            this.label2.Text = "Pay Item Description:";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(32, 23);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(65, 13);
            this.label1.TabIndex = 4;
            this.label1.Text = "Pay Item ID:";
            // 
            // comboBoxUnitOfMeasure
            // 
            this.comboBoxUnitOfMeasure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxUnitOfMeasure.FormattingEnabled = true;
            this.comboBoxUnitOfMeasure.ItemHeight = 13;
            this.comboBoxUnitOfMeasure.Location = new System.Drawing.Point(1240, 20);
            this.comboBoxUnitOfMeasure.Name = "comboBoxUnitOfMeasure";
            this.comboBoxUnitOfMeasure.Size = new System.Drawing.Size(111, 21);
            this.comboBoxUnitOfMeasure.TabIndex = 6;
            this.comboBoxUnitOfMeasure.SelectedIndexChanged += new System.EventHandler(this.comboBoxUnitOfMeasure_SelectedIndexChanged);
            // 
            // comboBoxGroupId
            // 
            this.comboBoxGroupId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxGroupId.FormattingEnabled = true;
            this.comboBoxGroupId.ItemHeight = 13;
            this.comboBoxGroupId.Items.AddRange(new object[] {
            "0100 - Structures",
            "0200 - Roadway",
            "0300 - Signing",
            "0400 - Lighting",
            "0500 - Signals",
            "0600 - Landscaping",
            "0700 - Utilities",
            "0900 - Mass Transit"});
            this.comboBoxGroupId.Location = new System.Drawing.Point(1031, 19);
            this.comboBoxGroupId.Name = "comboBoxGroupId";
            this.comboBoxGroupId.Size = new System.Drawing.Size(112, 21);
            this.comboBoxGroupId.TabIndex = 5;
            // 
            // textBoxPayItemDescription
            // 
            this.textBoxPayItemDescription.Location = new System.Drawing.Point(372, 18);
            this.textBoxPayItemDescription.Name = "textBoxPayItemDescription";
            this.textBoxPayItemDescription.Size = new System.Drawing.Size(589, 20);
            this.textBoxPayItemDescription.TabIndex = 4;
            // 
            // textBoxPayItemId1
            // 
            this.textBoxPayItemId1.Location = new System.Drawing.Point(103, 19);
            this.textBoxPayItemId1.MaxLength = 4;
            this.textBoxPayItemId1.Name = "textBoxPayItemId1";
            this.textBoxPayItemId1.Size = new System.Drawing.Size(45, 20);
            this.textBoxPayItemId1.TabIndex = 1;
            this.textBoxPayItemId1.TextChanged += new System.EventHandler(this.textBoxPayItemId1_TextChanged);
            // 
            // contextMenuStripFile
            // 
            this.contextMenuStripFile.Name = "contextMenuStrip1";
            this.contextMenuStripFile.Size = new System.Drawing.Size(61, 4);
            // 
            // contextMenuStripPayItems
            // 
            this.contextMenuStripPayItems.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.editToolStripMenuItem,
            this.deleteToolStripMenuItem});
            this.contextMenuStripPayItems.Name = "contextMenuStrip2";
            this.contextMenuStripPayItems.Size = new System.Drawing.Size(108, 48);
            // 
            // editToolStripMenuItem
            // 
            this.editToolStripMenuItem.Name = "editToolStripMenuItem";
            this.editToolStripMenuItem.Size = new System.Drawing.Size(107, 22);
            this.editToolStripMenuItem.Text = "Edit";
            this.editToolStripMenuItem.Click += new System.EventHandler(this.editToolStripMenuItem_Click);
            // 
            // deleteToolStripMenuItem
            // 
            this.deleteToolStripMenuItem.Name = "deleteToolStripMenuItem";
            this.deleteToolStripMenuItem.Size = new System.Drawing.Size(107, 22);
            this.deleteToolStripMenuItem.Text = "Delete";
            this.deleteToolStripMenuItem.Click += new System.EventHandler(this.deleteToolStripMenuItem_Click);
            // 
            // label8
            // 
            this.label8.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(15, 727);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(108, 13);
            this.label8.TabIndex = 5;
            this.label8.Text = "Number of Pay Items:";
            // 
            // labelNumPayItems
            // 
            this.labelNumPayItems.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelNumPayItems.AutoSize = true;
            this.labelNumPayItems.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelNumPayItems.Location = new System.Drawing.Point(129, 727);
            this.labelNumPayItems.Name = "labelNumPayItems";
            this.labelNumPayItems.Size = new System.Drawing.Size(14, 13);
            this.labelNumPayItems.TabIndex = 6;
            this.labelNumPayItems.Text = "0";
            // 
            // PayItemEditorForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1384, 761);
            this.Controls.Add(this.labelNumPayItems);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.groupBoxPayItem);
            this.Controls.Add(this.buttonSave);
            this.Controls.Add(this.buttonClose);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.menuStrip1);
            this.MainMenuStrip = this.menuStrip1;
            this.MinimumSize = new System.Drawing.Size(1400, 800);
            this.Name = "PayItemEditorForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Pay Item Editor";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PayItemEditorForm_FormClosing);
            this.Load += new System.EventHandler(this.PayItemEditorForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewPayItems)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.payItemDisplayDataBindingSource)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.groupBoxPayItem.ResumeLayout(false);
            this.groupBoxPayItem.PerformLayout();
            this.contextMenuStripPayItems.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.DataGridView dataGridViewPayItems;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button buttonClose;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem openToolStripMenuItem;
        private System.Windows.Forms.Button buttonSave;
        private System.Windows.Forms.ToolStripMenuItem saveToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;
        private System.Windows.Forms.SaveFileDialog saveFileDialog1;
        private System.Windows.Forms.BindingSource payItemDisplayDataBindingSource;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.GroupBox groupBoxPayItem;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.ComboBox comboBoxComputeMethodDescription;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.ComboBox comboBoxComputeMethod3D;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.ComboBox comboBoxComputeMethod;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox comboBoxUnitOfMeasure;
        private System.Windows.Forms.ComboBox comboBoxGroupId;
        private System.Windows.Forms.TextBox textBoxPayItemDescription;
        private System.Windows.Forms.TextBox textBoxPayItemId1;
        private System.Windows.Forms.Button buttonAdd;
        private System.Windows.Forms.TextBox textBoxPayItemId3;
        private System.Windows.Forms.TextBox textBoxPayItemId2;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripFile;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripPayItems;
        private System.Windows.Forms.ToolStripMenuItem editToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteToolStripMenuItem;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Button buttonAccept;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label labelNumPayItems;
        private System.Windows.Forms.ToolStripMenuItem adminToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loginToolStripMenuItem;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.DataGridViewTextBoxColumn payItemIdDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn payItemDescriptionDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn groupIdDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn unitOfMeasureDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn computeMethodDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn computeMethod3DDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn computeMethodDescriptionDataGridViewTextBoxColumn;
    }
}

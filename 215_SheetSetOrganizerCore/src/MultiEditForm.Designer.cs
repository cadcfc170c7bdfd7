namespace SheetSetOrganizerCore
{
    partial class MultiEditForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MultiEditForm));
            this.tabEditControlLayout = new System.Windows.Forms.TabControl();
            this.tabEditSheet = new System.Windows.Forms.TabPage();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBoxSheetInfo = new System.Windows.Forms.GroupBox();
            this.comboBoxComponents = new System.Windows.Forms.ComboBox();
            this.txtSheetTitle = new System.Windows.Forms.TextBox();
            this.lblSheetName = new System.Windows.Forms.Label();
            this.txtSheetName = new System.Windows.Forms.TextBox();
            this.lblSheetDescription = new System.Windows.Forms.Label();
            this.lblDrawingCheckedBy = new System.Windows.Forms.Label();
            this.txtDrawingCheckedBy = new System.Windows.Forms.TextBox();
            this.txtSheetDescription = new System.Windows.Forms.TextBox();
            this.lblSheetTitle = new System.Windows.Forms.Label();
            this.lblDrawnBy = new System.Windows.Forms.Label();
            this.txtDrawnBy = new System.Windows.Forms.TextBox();
            this.txtDesignCheckedBy = new System.Windows.Forms.TextBox();
            this.lblDesignCheckedBy = new System.Windows.Forms.Label();
            this.txtDesignedBy = new System.Windows.Forms.TextBox();
            this.lblSheetComponent = new System.Windows.Forms.Label();
            this.lblDesignedBy = new System.Windows.Forms.Label();
            this.groupBoxProjectInfo = new System.Windows.Forms.GroupBox();
            this.comboBoxCounties3 = new System.Windows.Forms.ComboBox();
            this.comboBoxCounties2 = new System.Windows.Forms.ComboBox();
            this.comboBoxCounties1 = new System.Windows.Forms.ComboBox();
            this.txtFPID3 = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtFPID2 = new System.Windows.Forms.TextBox();
            this.txtFPID1 = new System.Windows.Forms.TextBox();
            this.lblFPID2 = new System.Windows.Forms.Label();
            this.lblFPID1 = new System.Windows.Forms.Label();
            this.lblFPID3 = new System.Windows.Forms.Label();
            this.txtStructProjectName = new System.Windows.Forms.TextBox();
            this.lblCounty3 = new System.Windows.Forms.Label();
            this.lblCounty1 = new System.Windows.Forms.Label();
            this.lblStructProjectName = new System.Windows.Forms.Label();
            this.lblCounty2 = new System.Windows.Forms.Label();
            this.txtRoadNumber = new System.Windows.Forms.TextBox();
            this.lblRoadNumber = new System.Windows.Forms.Label();
            this.txtProjectDescription = new System.Windows.Forms.TextBox();
            this.lblProjectDesc = new System.Windows.Forms.Label();
            this.dgListView = new System.Windows.Forms.ListView();
            this.tabCustomProperties = new System.Windows.Forms.TabPage();
            this.dataGridViewCustomProperties = new System.Windows.Forms.DataGridView();
            this.ColumnChecked = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.lblSelectedSheets = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnApply = new System.Windows.Forms.Button();
            this.lblObsolete = new System.Windows.Forms.Label();
            this.tabEditControlLayout.SuspendLayout();
            this.tabEditSheet.SuspendLayout();
            this.groupBoxSheetInfo.SuspendLayout();
            this.groupBoxProjectInfo.SuspendLayout();
            this.tabCustomProperties.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewCustomProperties)).BeginInit();
            this.SuspendLayout();
            // 
            // tabEditControlLayout
            // 
            this.tabEditControlLayout.Controls.Add(this.tabEditSheet);
            this.tabEditControlLayout.Controls.Add(this.tabCustomProperties);
            this.tabEditControlLayout.Location = new System.Drawing.Point(14, 14);
            this.tabEditControlLayout.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.tabEditControlLayout.Name = "tabEditControlLayout";
            this.tabEditControlLayout.SelectedIndex = 0;
            this.tabEditControlLayout.Size = new System.Drawing.Size(693, 577);
            this.tabEditControlLayout.TabIndex = 0;
            this.tabEditControlLayout.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(this.tabEditControlLayout_Selecting);
            // 
            // tabEditSheet
            // 
            this.tabEditSheet.Controls.Add(this.label1);
            this.tabEditSheet.Controls.Add(this.groupBoxSheetInfo);
            this.tabEditSheet.Controls.Add(this.groupBoxProjectInfo);
            this.tabEditSheet.Controls.Add(this.dgListView);
            this.tabEditSheet.Location = new System.Drawing.Point(4, 24);
            this.tabEditSheet.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.tabEditSheet.Name = "tabEditSheet";
            this.tabEditSheet.Padding = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.tabEditSheet.Size = new System.Drawing.Size(685, 549);
            this.tabEditSheet.TabIndex = 0;
            this.tabEditSheet.Text = "Multi-Sheet Edit";
            this.tabEditSheet.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(7, 3);
            this.label1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(90, 13);
            this.label1.TabIndex = 83;
            this.label1.Text = "Editable Fields";
            // 
            // groupBoxSheetInfo
            // 
            this.groupBoxSheetInfo.Controls.Add(this.comboBoxComponents);
            this.groupBoxSheetInfo.Controls.Add(this.txtSheetTitle);
            this.groupBoxSheetInfo.Controls.Add(this.lblSheetName);
            this.groupBoxSheetInfo.Controls.Add(this.txtSheetName);
            this.groupBoxSheetInfo.Controls.Add(this.lblSheetDescription);
            this.groupBoxSheetInfo.Controls.Add(this.lblDrawingCheckedBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtDrawingCheckedBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtSheetDescription);
            this.groupBoxSheetInfo.Controls.Add(this.lblSheetTitle);
            this.groupBoxSheetInfo.Controls.Add(this.lblDrawnBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtDrawnBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtDesignCheckedBy);
            this.groupBoxSheetInfo.Controls.Add(this.lblDesignCheckedBy);
            this.groupBoxSheetInfo.Controls.Add(this.txtDesignedBy);
            this.groupBoxSheetInfo.Controls.Add(this.lblSheetComponent);
            this.groupBoxSheetInfo.Controls.Add(this.lblDesignedBy);
            this.groupBoxSheetInfo.Location = new System.Drawing.Point(189, 264);
            this.groupBoxSheetInfo.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.groupBoxSheetInfo.Name = "groupBoxSheetInfo";
            this.groupBoxSheetInfo.Padding = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.groupBoxSheetInfo.Size = new System.Drawing.Size(484, 271);
            this.groupBoxSheetInfo.TabIndex = 13;
            this.groupBoxSheetInfo.TabStop = false;
            this.groupBoxSheetInfo.Text = "Sheet Information";
            // 
            // comboBoxComponents
            // 
            this.comboBoxComponents.FormattingEnabled = true;
            this.comboBoxComponents.Location = new System.Drawing.Point(7, 82);
            this.comboBoxComponents.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.comboBoxComponents.Name = "comboBoxComponents";
            this.comboBoxComponents.Size = new System.Drawing.Size(338, 23);
            this.comboBoxComponents.TabIndex = 14;
            this.comboBoxComponents.Tag = "ComponentName";
            // 
            // txtSheetTitle
            // 
            this.txtSheetTitle.Location = new System.Drawing.Point(7, 37);
            this.txtSheetTitle.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtSheetTitle.Name = "txtSheetTitle";
            this.txtSheetTitle.Size = new System.Drawing.Size(145, 23);
            this.txtSheetTitle.TabIndex = 13;
            this.txtSheetTitle.Tag = "SheetTitle";
            this.txtSheetTitle.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtSheetTitle_KeyPress);
            // 
            // lblSheetName
            // 
            this.lblSheetName.AutoSize = true;
            this.lblSheetName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSheetName.Location = new System.Drawing.Point(156, 18);
            this.lblSheetName.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblSheetName.Name = "lblSheetName";
            this.lblSheetName.Size = new System.Drawing.Size(76, 13);
            this.lblSheetName.TabIndex = 47;
            this.lblSheetName.Text = "Sheet Name";
            // 
            // txtSheetName
            // 
            this.txtSheetName.Enabled = false;
            this.txtSheetName.Location = new System.Drawing.Point(160, 37);
            this.txtSheetName.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtSheetName.Name = "txtSheetName";
            this.txtSheetName.ReadOnly = true;
            this.txtSheetName.Size = new System.Drawing.Size(316, 23);
            this.txtSheetName.TabIndex = 16;
            this.txtSheetName.Tag = "SheetName";
            // 
            // lblSheetDescription
            // 
            this.lblSheetDescription.AutoSize = true;
            this.lblSheetDescription.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSheetDescription.Location = new System.Drawing.Point(4, 110);
            this.lblSheetDescription.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblSheetDescription.Name = "lblSheetDescription";
            this.lblSheetDescription.Size = new System.Drawing.Size(108, 13);
            this.lblSheetDescription.TabIndex = 40;
            this.lblSheetDescription.Text = "Sheet Description";
            // 
            // lblDrawingCheckedBy
            // 
            this.lblDrawingCheckedBy.AutoSize = true;
            this.lblDrawingCheckedBy.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDrawingCheckedBy.Location = new System.Drawing.Point(360, 155);
            this.lblDrawingCheckedBy.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblDrawingCheckedBy.Name = "lblDrawingCheckedBy";
            this.lblDrawingCheckedBy.Size = new System.Drawing.Size(101, 13);
            this.lblDrawingCheckedBy.TabIndex = 78;
            this.lblDrawingCheckedBy.Text = "Drw Checked By";
            // 
            // txtDrawingCheckedBy
            // 
            this.txtDrawingCheckedBy.Location = new System.Drawing.Point(364, 173);
            this.txtDrawingCheckedBy.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtDrawingCheckedBy.Name = "txtDrawingCheckedBy";
            this.txtDrawingCheckedBy.Size = new System.Drawing.Size(111, 23);
            this.txtDrawingCheckedBy.TabIndex = 20;
            this.txtDrawingCheckedBy.Tag = "DrawingCheckedBy";
            // 
            // txtSheetDescription
            // 
            this.txtSheetDescription.Location = new System.Drawing.Point(7, 128);
            this.txtSheetDescription.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtSheetDescription.Name = "txtSheetDescription";
            this.txtSheetDescription.Size = new System.Drawing.Size(468, 23);
            this.txtSheetDescription.TabIndex = 16;
            this.txtSheetDescription.Tag = "SheetDescription";
            // 
            // lblSheetTitle
            // 
            this.lblSheetTitle.AutoSize = true;
            this.lblSheetTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSheetTitle.Location = new System.Drawing.Point(4, 18);
            this.lblSheetTitle.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblSheetTitle.Name = "lblSheetTitle";
            this.lblSheetTitle.Size = new System.Drawing.Size(69, 13);
            this.lblSheetTitle.TabIndex = 62;
            this.lblSheetTitle.Text = "Sheet Title";
            // 
            // lblDrawnBy
            // 
            this.lblDrawnBy.AutoSize = true;
            this.lblDrawnBy.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDrawnBy.Location = new System.Drawing.Point(241, 155);
            this.lblDrawnBy.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblDrawnBy.Name = "lblDrawnBy";
            this.lblDrawnBy.Size = new System.Drawing.Size(61, 13);
            this.lblDrawnBy.TabIndex = 70;
            this.lblDrawnBy.Text = "Drawn By";
            // 
            // txtDrawnBy
            // 
            this.txtDrawnBy.Location = new System.Drawing.Point(245, 173);
            this.txtDrawnBy.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtDrawnBy.Name = "txtDrawnBy";
            this.txtDrawnBy.Size = new System.Drawing.Size(111, 23);
            this.txtDrawnBy.TabIndex = 19;
            this.txtDrawnBy.Tag = "DrawnBy";
            // 
            // txtDesignCheckedBy
            // 
            this.txtDesignCheckedBy.Location = new System.Drawing.Point(126, 173);
            this.txtDesignCheckedBy.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtDesignCheckedBy.Name = "txtDesignCheckedBy";
            this.txtDesignCheckedBy.Size = new System.Drawing.Size(111, 23);
            this.txtDesignCheckedBy.TabIndex = 18;
            this.txtDesignCheckedBy.Tag = "DesignCheckedBy";
            // 
            // lblDesignCheckedBy
            // 
            this.lblDesignCheckedBy.AutoSize = true;
            this.lblDesignCheckedBy.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDesignCheckedBy.Location = new System.Drawing.Point(122, 155);
            this.lblDesignCheckedBy.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblDesignCheckedBy.Name = "lblDesignCheckedBy";
            this.lblDesignCheckedBy.Size = new System.Drawing.Size(101, 13);
            this.lblDesignCheckedBy.TabIndex = 68;
            this.lblDesignCheckedBy.Text = "Dsg Checked By";
            // 
            // txtDesignedBy
            // 
            this.txtDesignedBy.Location = new System.Drawing.Point(7, 173);
            this.txtDesignedBy.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtDesignedBy.Name = "txtDesignedBy";
            this.txtDesignedBy.Size = new System.Drawing.Size(111, 23);
            this.txtDesignedBy.TabIndex = 17;
            this.txtDesignedBy.Tag = "DesignedBy";
            // 
            // lblSheetComponent
            // 
            this.lblSheetComponent.AutoSize = true;
            this.lblSheetComponent.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSheetComponent.Location = new System.Drawing.Point(4, 63);
            this.lblSheetComponent.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblSheetComponent.Name = "lblSheetComponent";
            this.lblSheetComponent.Size = new System.Drawing.Size(106, 13);
            this.lblSheetComponent.TabIndex = 56;
            this.lblSheetComponent.Text = "Component Name";
            // 
            // lblDesignedBy
            // 
            this.lblDesignedBy.AutoSize = true;
            this.lblDesignedBy.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDesignedBy.Location = new System.Drawing.Point(4, 155);
            this.lblDesignedBy.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblDesignedBy.Name = "lblDesignedBy";
            this.lblDesignedBy.Size = new System.Drawing.Size(78, 13);
            this.lblDesignedBy.TabIndex = 69;
            this.lblDesignedBy.Text = "Designed By";
            // 
            // groupBoxProjectInfo
            // 
            this.groupBoxProjectInfo.Controls.Add(this.comboBoxCounties3);
            this.groupBoxProjectInfo.Controls.Add(this.comboBoxCounties2);
            this.groupBoxProjectInfo.Controls.Add(this.comboBoxCounties1);
            this.groupBoxProjectInfo.Controls.Add(this.txtFPID3);
            this.groupBoxProjectInfo.Controls.Add(this.label2);
            this.groupBoxProjectInfo.Controls.Add(this.txtFPID2);
            this.groupBoxProjectInfo.Controls.Add(this.txtFPID1);
            this.groupBoxProjectInfo.Controls.Add(this.lblFPID2);
            this.groupBoxProjectInfo.Controls.Add(this.lblFPID1);
            this.groupBoxProjectInfo.Controls.Add(this.lblFPID3);
            this.groupBoxProjectInfo.Controls.Add(this.txtStructProjectName);
            this.groupBoxProjectInfo.Controls.Add(this.lblCounty3);
            this.groupBoxProjectInfo.Controls.Add(this.lblCounty1);
            this.groupBoxProjectInfo.Controls.Add(this.lblStructProjectName);
            this.groupBoxProjectInfo.Controls.Add(this.lblCounty2);
            this.groupBoxProjectInfo.Controls.Add(this.txtRoadNumber);
            this.groupBoxProjectInfo.Controls.Add(this.lblRoadNumber);
            this.groupBoxProjectInfo.Controls.Add(this.txtProjectDescription);
            this.groupBoxProjectInfo.Controls.Add(this.lblProjectDesc);
            this.groupBoxProjectInfo.Location = new System.Drawing.Point(189, 7);
            this.groupBoxProjectInfo.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.groupBoxProjectInfo.Name = "groupBoxProjectInfo";
            this.groupBoxProjectInfo.Padding = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.groupBoxProjectInfo.Size = new System.Drawing.Size(484, 250);
            this.groupBoxProjectInfo.TabIndex = 2;
            this.groupBoxProjectInfo.TabStop = false;
            this.groupBoxProjectInfo.Text = "Project Information";
            // 
            // comboBoxCounties3
            // 
            this.comboBoxCounties3.FormattingEnabled = true;
            this.comboBoxCounties3.Location = new System.Drawing.Point(324, 126);
            this.comboBoxCounties3.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.comboBoxCounties3.Name = "comboBoxCounties3";
            this.comboBoxCounties3.Size = new System.Drawing.Size(151, 23);
            this.comboBoxCounties3.TabIndex = 9;
            this.comboBoxCounties3.Tag = "County3";
            // 
            // comboBoxCounties2
            // 
            this.comboBoxCounties2.FormattingEnabled = true;
            this.comboBoxCounties2.Location = new System.Drawing.Point(166, 126);
            this.comboBoxCounties2.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.comboBoxCounties2.Name = "comboBoxCounties2";
            this.comboBoxCounties2.Size = new System.Drawing.Size(151, 23);
            this.comboBoxCounties2.TabIndex = 8;
            this.comboBoxCounties2.Tag = "County2";
            // 
            // comboBoxCounties1
            // 
            this.comboBoxCounties1.FormattingEnabled = true;
            this.comboBoxCounties1.Location = new System.Drawing.Point(7, 126);
            this.comboBoxCounties1.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.comboBoxCounties1.Name = "comboBoxCounties1";
            this.comboBoxCounties1.Size = new System.Drawing.Size(151, 23);
            this.comboBoxCounties1.TabIndex = 7;
            this.comboBoxCounties1.Tag = "County1";
            // 
            // txtFPID3
            // 
            this.txtFPID3.Location = new System.Drawing.Point(324, 81);
            this.txtFPID3.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtFPID3.Name = "txtFPID3";
            this.txtFPID3.Size = new System.Drawing.Size(151, 23);
            this.txtFPID3.TabIndex = 6;
            this.txtFPID3.Tag = "FPID3";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(268, 62);
            this.label2.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(0, 15);
            this.label2.TabIndex = 54;
            // 
            // txtFPID2
            // 
            this.txtFPID2.Location = new System.Drawing.Point(166, 81);
            this.txtFPID2.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtFPID2.Name = "txtFPID2";
            this.txtFPID2.Size = new System.Drawing.Size(151, 23);
            this.txtFPID2.TabIndex = 5;
            this.txtFPID2.Tag = "FPID2";
            // 
            // txtFPID1
            // 
            this.txtFPID1.Location = new System.Drawing.Point(7, 81);
            this.txtFPID1.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtFPID1.Name = "txtFPID1";
            this.txtFPID1.Size = new System.Drawing.Size(151, 23);
            this.txtFPID1.TabIndex = 4;
            this.txtFPID1.Tag = "FPID1";
            // 
            // lblFPID2
            // 
            this.lblFPID2.AutoSize = true;
            this.lblFPID2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFPID2.Location = new System.Drawing.Point(162, 62);
            this.lblFPID2.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblFPID2.Name = "lblFPID2";
            this.lblFPID2.Size = new System.Drawing.Size(130, 13);
            this.lblFPID2.TabIndex = 46;
            this.lblFPID2.Text = "Financial Project ID 2";
            // 
            // lblFPID1
            // 
            this.lblFPID1.AutoSize = true;
            this.lblFPID1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFPID1.Location = new System.Drawing.Point(4, 62);
            this.lblFPID1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblFPID1.Name = "lblFPID1";
            this.lblFPID1.Size = new System.Drawing.Size(130, 13);
            this.lblFPID1.TabIndex = 38;
            this.lblFPID1.Text = "Financial Project ID 1";
            // 
            // lblFPID3
            // 
            this.lblFPID3.AutoSize = true;
            this.lblFPID3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFPID3.Location = new System.Drawing.Point(321, 62);
            this.lblFPID3.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblFPID3.Name = "lblFPID3";
            this.lblFPID3.Size = new System.Drawing.Size(130, 13);
            this.lblFPID3.TabIndex = 65;
            this.lblFPID3.Text = "Financial Project ID 3";
            // 
            // txtStructProjectName
            // 
            this.txtStructProjectName.Location = new System.Drawing.Point(7, 217);
            this.txtStructProjectName.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtStructProjectName.Name = "txtStructProjectName";
            this.txtStructProjectName.Size = new System.Drawing.Size(468, 23);
            this.txtStructProjectName.TabIndex = 12;
            this.txtStructProjectName.Tag = "StructProjectName";
            // 
            // lblCounty3
            // 
            this.lblCounty3.AutoSize = true;
            this.lblCounty3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCounty3.Location = new System.Drawing.Point(321, 107);
            this.lblCounty3.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblCounty3.Name = "lblCounty3";
            this.lblCounty3.Size = new System.Drawing.Size(57, 13);
            this.lblCounty3.TabIndex = 52;
            this.lblCounty3.Text = "County 3";
            // 
            // lblCounty1
            // 
            this.lblCounty1.AutoSize = true;
            this.lblCounty1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCounty1.Location = new System.Drawing.Point(4, 107);
            this.lblCounty1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblCounty1.Name = "lblCounty1";
            this.lblCounty1.Size = new System.Drawing.Size(57, 13);
            this.lblCounty1.TabIndex = 44;
            this.lblCounty1.Text = "County 1";
            // 
            // lblStructProjectName
            // 
            this.lblStructProjectName.AutoSize = true;
            this.lblStructProjectName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblStructProjectName.Location = new System.Drawing.Point(4, 198);
            this.lblStructProjectName.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblStructProjectName.Name = "lblStructProjectName";
            this.lblStructProjectName.Size = new System.Drawing.Size(121, 13);
            this.lblStructProjectName.TabIndex = 71;
            this.lblStructProjectName.Text = "Struct Project Name";
            // 
            // lblCounty2
            // 
            this.lblCounty2.AutoSize = true;
            this.lblCounty2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCounty2.Location = new System.Drawing.Point(162, 107);
            this.lblCounty2.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblCounty2.Name = "lblCounty2";
            this.lblCounty2.Size = new System.Drawing.Size(57, 13);
            this.lblCounty2.TabIndex = 42;
            this.lblCounty2.Text = "County 2";
            // 
            // txtRoadNumber
            // 
            this.txtRoadNumber.Location = new System.Drawing.Point(7, 172);
            this.txtRoadNumber.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtRoadNumber.MaxLength = 7;
            this.txtRoadNumber.Name = "txtRoadNumber";
            this.txtRoadNumber.Size = new System.Drawing.Size(76, 23);
            this.txtRoadNumber.TabIndex = 10;
            this.txtRoadNumber.Tag = "RoadNumber";
            // 
            // lblRoadNumber
            // 
            this.lblRoadNumber.AutoSize = true;
            this.lblRoadNumber.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblRoadNumber.Location = new System.Drawing.Point(4, 153);
            this.lblRoadNumber.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblRoadNumber.Name = "lblRoadNumber";
            this.lblRoadNumber.Size = new System.Drawing.Size(49, 13);
            this.lblRoadNumber.TabIndex = 48;
            this.lblRoadNumber.Text = "Road #";
            // 
            // txtProjectDescription
            // 
            this.txtProjectDescription.Location = new System.Drawing.Point(7, 36);
            this.txtProjectDescription.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtProjectDescription.Name = "txtProjectDescription";
            this.txtProjectDescription.Size = new System.Drawing.Size(468, 23);
            this.txtProjectDescription.TabIndex = 3;
            this.txtProjectDescription.Tag = "ProjectDescription";
            // 
            // lblProjectDesc
            // 
            this.lblProjectDesc.AutoSize = true;
            this.lblProjectDesc.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblProjectDesc.Location = new System.Drawing.Point(4, 17);
            this.lblProjectDesc.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblProjectDesc.Name = "lblProjectDesc";
            this.lblProjectDesc.Size = new System.Drawing.Size(115, 13);
            this.lblProjectDesc.TabIndex = 59;
            this.lblProjectDesc.Text = "Project Description";
            // 
            // dgListView
            // 
            this.dgListView.CheckBoxes = true;
            this.dgListView.Location = new System.Drawing.Point(7, 22);
            this.dgListView.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.dgListView.Name = "dgListView";
            this.dgListView.Size = new System.Drawing.Size(174, 513);
            this.dgListView.TabIndex = 1;
            this.dgListView.UseCompatibleStateImageBehavior = false;
            this.dgListView.View = System.Windows.Forms.View.List;
            this.dgListView.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.dgListView_ItemCheck);
            // 
            // tabCustomProperties
            // 
            this.tabCustomProperties.Controls.Add(this.dataGridViewCustomProperties);
            this.tabCustomProperties.Location = new System.Drawing.Point(4, 24);
            this.tabCustomProperties.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.tabCustomProperties.Name = "tabCustomProperties";
            this.tabCustomProperties.Padding = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.tabCustomProperties.Size = new System.Drawing.Size(685, 549);
            this.tabCustomProperties.TabIndex = 2;
            this.tabCustomProperties.Text = "Custom Properties";
            this.tabCustomProperties.UseVisualStyleBackColor = true;
            // 
            // dataGridViewCustomProperties
            // 
            this.dataGridViewCustomProperties.AllowUserToDeleteRows = false;
            this.dataGridViewCustomProperties.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridViewCustomProperties.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewCustomProperties.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ColumnChecked});
            this.dataGridViewCustomProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewCustomProperties.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dataGridViewCustomProperties.Location = new System.Drawing.Point(4, 3);
            this.dataGridViewCustomProperties.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.dataGridViewCustomProperties.MultiSelect = false;
            this.dataGridViewCustomProperties.Name = "dataGridViewCustomProperties";
            this.dataGridViewCustomProperties.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dataGridViewCustomProperties.Size = new System.Drawing.Size(677, 543);
            this.dataGridViewCustomProperties.StandardTab = true;
            this.dataGridViewCustomProperties.TabIndex = 1;
            this.dataGridViewCustomProperties.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewCustomProperties_CellClick);
            // 
            // ColumnChecked
            // 
            this.ColumnChecked.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader;
            this.ColumnChecked.FalseValue = "true";
            this.ColumnChecked.HeaderText = "Edit";
            this.ColumnChecked.Name = "ColumnChecked";
            this.ColumnChecked.TrueValue = "false";
            this.ColumnChecked.Width = 33;
            // 
            // lblSelectedSheets
            // 
            this.lblSelectedSheets.AutoSize = true;
            this.lblSelectedSheets.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSelectedSheets.Location = new System.Drawing.Point(10, 605);
            this.lblSelectedSheets.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblSelectedSheets.Name = "lblSelectedSheets";
            this.lblSelectedSheets.Size = new System.Drawing.Size(166, 13);
            this.lblSelectedSheets.TabIndex = 65;
            this.lblSelectedSheets.Text = "Number of Selected Sheets:";
            // 
            // btnCancel
            // 
            this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
            this.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnCancel.Location = new System.Drawing.Point(612, 598);
            this.btnCancel.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(93, 29);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnApply
            // 
            this.btnApply.Image = ((System.Drawing.Image)(resources.GetObject("btnApply.Image")));
            this.btnApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnApply.Location = new System.Drawing.Point(512, 598);
            this.btnApply.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(93, 29);
            this.btnApply.TabIndex = 1;
            this.btnApply.Text = "&Apply";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // lblObsolete
            // 
            this.lblObsolete.AutoSize = true;
            this.lblObsolete.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblObsolete.ForeColor = System.Drawing.Color.Red;
            this.lblObsolete.Location = new System.Drawing.Point(436, 10);
            this.lblObsolete.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblObsolete.Name = "lblObsolete";
            this.lblObsolete.Size = new System.Drawing.Size(0, 13);
            this.lblObsolete.TabIndex = 67;
            // 
            // MultiEditForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(720, 636);
            this.Controls.Add(this.lblObsolete);
            this.Controls.Add(this.tabEditControlLayout);
            this.Controls.Add(this.lblSelectedSheets);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnApply);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.MaximizeBox = false;
            this.Name = "MultiEditForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Multiple Sheet Edit";
            this.Load += new System.EventHandler(this.MultiEditForm_Load);
            this.tabEditControlLayout.ResumeLayout(false);
            this.tabEditSheet.ResumeLayout(false);
            this.tabEditSheet.PerformLayout();
            this.groupBoxSheetInfo.ResumeLayout(false);
            this.groupBoxSheetInfo.PerformLayout();
            this.groupBoxProjectInfo.ResumeLayout(false);
            this.groupBoxProjectInfo.PerformLayout();
            this.tabCustomProperties.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewCustomProperties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.TabControl tabEditControlLayout;
        private System.Windows.Forms.TabPage tabEditSheet;
        private System.Windows.Forms.TextBox txtDrawingCheckedBy;
        private System.Windows.Forms.Label lblDrawingCheckedBy;
        private System.Windows.Forms.TextBox txtStructProjectName;
        private System.Windows.Forms.TextBox txtDrawnBy;
        private System.Windows.Forms.TextBox txtDesignedBy;
        private System.Windows.Forms.TextBox txtDesignCheckedBy;
        private System.Windows.Forms.Label lblStructProjectName;
        private System.Windows.Forms.Label lblDrawnBy;
        private System.Windows.Forms.Label lblDesignedBy;
        private System.Windows.Forms.Label lblDesignCheckedBy;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnApply;
        private System.Windows.Forms.Label lblFPID3;
        private System.Windows.Forms.Label lblSheetTitle;
        private System.Windows.Forms.Label lblProjectDesc;
        private System.Windows.Forms.TextBox txtSheetDescription;
        private System.Windows.Forms.TextBox txtProjectDescription;
        private System.Windows.Forms.Label lblSheetDescription;
        private System.Windows.Forms.Label lblCounty2;
        private System.Windows.Forms.Label lblFPID1;
        private System.Windows.Forms.Label lblCounty1;
        private System.Windows.Forms.Label lblSheetComponent;
        private System.Windows.Forms.TextBox txtSheetName;
        private System.Windows.Forms.TextBox txtSheetTitle;
        private System.Windows.Forms.Label lblFPID2;
        private System.Windows.Forms.TextBox txtRoadNumber;
        private System.Windows.Forms.TextBox txtFPID1;
        private System.Windows.Forms.Label lblCounty3;
        private System.Windows.Forms.Label lblSheetName;
        private System.Windows.Forms.TextBox txtFPID3;
        private System.Windows.Forms.TextBox txtFPID2;
        private System.Windows.Forms.Label lblRoadNumber;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ListView dgListView;
        private System.Windows.Forms.Label lblSelectedSheets;
        private System.Windows.Forms.GroupBox groupBoxProjectInfo;
        private System.Windows.Forms.GroupBox groupBoxSheetInfo;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox comboBoxComponents;
        private System.Windows.Forms.ComboBox comboBoxCounties3;
        private System.Windows.Forms.ComboBox comboBoxCounties2;
        private System.Windows.Forms.ComboBox comboBoxCounties1;
        private System.Windows.Forms.TabPage tabCustomProperties;
        private System.Windows.Forms.DataGridView dataGridViewCustomProperties;
        private System.Windows.Forms.DataGridViewCheckBoxColumn ColumnChecked;
        private System.Windows.Forms.Label lblObsolete;
    }
}

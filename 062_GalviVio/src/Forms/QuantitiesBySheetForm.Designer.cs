namespace GalviVio.Forms
{
    partial class QuantitiesBySheetForm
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
            this.groupBoxViewFrameGroups = new System.Windows.Forms.GroupBox();
            this.listBoxViewFrameGroups = new System.Windows.Forms.ListBox();
            this.groupBoxViewFrames = new System.Windows.Forms.GroupBox();
            this.dataGridViewFrames = new System.Windows.Forms.DataGridView();
            this.sheetNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.viewFrameGroupName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.buttonClose = new System.Windows.Forms.Button();
            this.buttonCalculate = new System.Windows.Forms.Button();
            this.bindingSourceViewFrames = new System.Windows.Forms.BindingSource(this.components);
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label2 = new System.Windows.Forms.Label();
            this.checkBoxOpenOutputFile = new System.Windows.Forms.CheckBox();
            this.buttonBrowseOutputDirectory = new System.Windows.Forms.Button();
            this.textBoxOutputDirectory = new System.Windows.Forms.TextBox();
            this.folderBrowserDialogOutputDirectory = new System.Windows.Forms.FolderBrowserDialog();
            this.groupBoxViewFrameGroups.SuspendLayout();
            this.groupBoxViewFrames.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewFrames)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceViewFrames)).BeginInit();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBoxViewFrameGroups
            // 
            this.groupBoxViewFrameGroups.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxViewFrameGroups.Controls.Add(this.listBoxViewFrameGroups);
            this.groupBoxViewFrameGroups.Location = new System.Drawing.Point(12, 12);
            this.groupBoxViewFrameGroups.Name = "groupBoxViewFrameGroups";
            this.groupBoxViewFrameGroups.Size = new System.Drawing.Size(359, 150);
            this.groupBoxViewFrameGroups.TabIndex = 0;
            this.groupBoxViewFrameGroups.TabStop = false;
            this.groupBoxViewFrameGroups.Text = "View Frame Groups";
            // 
            // listBoxViewFrameGroups
            // 
            this.listBoxViewFrameGroups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listBoxViewFrameGroups.FormattingEnabled = true;
            this.listBoxViewFrameGroups.Location = new System.Drawing.Point(3, 16);
            this.listBoxViewFrameGroups.Name = "listBoxViewFrameGroups";
            this.listBoxViewFrameGroups.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.listBoxViewFrameGroups.Size = new System.Drawing.Size(353, 131);
            this.listBoxViewFrameGroups.Sorted = true;
            this.listBoxViewFrameGroups.TabIndex = 0;
            this.listBoxViewFrameGroups.SelectedIndexChanged += new System.EventHandler(this.listBoxViewFrameGroups_SelectedIndexChanged);
            // 
            // groupBoxViewFrames
            // 
            this.groupBoxViewFrames.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxViewFrames.Controls.Add(this.dataGridViewFrames);
            this.groupBoxViewFrames.Location = new System.Drawing.Point(12, 165);
            this.groupBoxViewFrames.Name = "groupBoxViewFrames";
            this.groupBoxViewFrames.Size = new System.Drawing.Size(359, 260);
            this.groupBoxViewFrames.TabIndex = 1;
            this.groupBoxViewFrames.TabStop = false;
            this.groupBoxViewFrames.Text = "View Frames";
            // 
            // dataGridViewFrames
            // 
            this.dataGridViewFrames.AllowUserToAddRows = false;
            this.dataGridViewFrames.AllowUserToDeleteRows = false;
            this.dataGridViewFrames.AllowUserToResizeRows = false;
            this.dataGridViewFrames.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridViewFrames.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.dataGridViewFrames.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewFrames.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.sheetNumber,
            this.viewFrameGroupName});
            this.dataGridViewFrames.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewFrames.Location = new System.Drawing.Point(3, 16);
            this.dataGridViewFrames.Name = "dataGridViewFrames";
            this.dataGridViewFrames.ReadOnly = true;
            this.dataGridViewFrames.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridViewFrames.Size = new System.Drawing.Size(353, 241);
            this.dataGridViewFrames.TabIndex = 0;
            // 
            // sheetNumber
            // 
            this.sheetNumber.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.sheetNumber.DataPropertyName = "sheetNumber";
            this.sheetNumber.FillWeight = 101.5228F;
            this.sheetNumber.HeaderText = "Sheet Number";
            this.sheetNumber.Name = "sheetNumber";
            this.sheetNumber.ReadOnly = true;
            // 
            // viewFrameGroupName
            // 
            this.viewFrameGroupName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.viewFrameGroupName.DataPropertyName = "viewFrameGroupName";
            this.viewFrameGroupName.FillWeight = 98.47716F;
            this.viewFrameGroupName.HeaderText = "ViewFrame Group";
            this.viewFrameGroupName.Name = "viewFrameGroupName";
            this.viewFrameGroupName.ReadOnly = true;
            // 
            // buttonClose
            // 
            this.buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonClose.Location = new System.Drawing.Point(297, 526);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 2;
            this.buttonClose.Text = "Close";
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // buttonCalculate
            // 
            this.buttonCalculate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCalculate.Location = new System.Drawing.Point(216, 526);
            this.buttonCalculate.Name = "buttonCalculate";
            this.buttonCalculate.Size = new System.Drawing.Size(75, 23);
            this.buttonCalculate.TabIndex = 3;
            this.buttonCalculate.Text = "Calculate";
            this.buttonCalculate.UseVisualStyleBackColor = true;
            this.buttonCalculate.Click += new System.EventHandler(this.buttonCalculate_Click);
            // 
            // bindingSourceViewFrames
            // 
            this.bindingSourceViewFrames.AllowNew = false;
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.checkBoxOpenOutputFile);
            this.groupBox1.Controls.Add(this.buttonBrowseOutputDirectory);
            this.groupBox1.Controls.Add(this.textBoxOutputDirectory);
            this.groupBox1.Location = new System.Drawing.Point(12, 431);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(360, 89);
            this.groupBox1.TabIndex = 4;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Output Options";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(6, 22);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(106, 13);
            this.label2.TabIndex = 4;
            this.label2.Text = "File Output Directory:";
            // 
            // checkBoxOpenOutputFile
            // 
            this.checkBoxOpenOutputFile.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.checkBoxOpenOutputFile.AutoSize = true;
            this.checkBoxOpenOutputFile.Checked = true;
            this.checkBoxOpenOutputFile.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxOpenOutputFile.Location = new System.Drawing.Point(6, 66);
            this.checkBoxOpenOutputFile.Name = "checkBoxOpenOutputFile";
            this.checkBoxOpenOutputFile.Size = new System.Drawing.Size(106, 17);
            this.checkBoxOpenOutputFile.TabIndex = 3;
            this.checkBoxOpenOutputFile.Text = "Open Output File";
            this.checkBoxOpenOutputFile.UseVisualStyleBackColor = true;
            // 
            // buttonBrowseOutputDirectory
            // 
            this.buttonBrowseOutputDirectory.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonBrowseOutputDirectory.Location = new System.Drawing.Point(330, 38);
            this.buttonBrowseOutputDirectory.Name = "buttonBrowseOutputDirectory";
            this.buttonBrowseOutputDirectory.Size = new System.Drawing.Size(24, 23);
            this.buttonBrowseOutputDirectory.TabIndex = 2;
            this.buttonBrowseOutputDirectory.Text = "...";
            this.buttonBrowseOutputDirectory.UseVisualStyleBackColor = true;
            this.buttonBrowseOutputDirectory.Click += new System.EventHandler(this.buttonBrowseOutputDirectory_Click);
            // 
            // textBoxOutputDirectory
            // 
            this.textBoxOutputDirectory.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxOutputDirectory.Location = new System.Drawing.Point(6, 40);
            this.textBoxOutputDirectory.Name = "textBoxOutputDirectory";
            this.textBoxOutputDirectory.Size = new System.Drawing.Size(318, 20);
            this.textBoxOutputDirectory.TabIndex = 0;
            // 
            // folderBrowserDialogOutputDirectory
            // 
            this.folderBrowserDialogOutputDirectory.Description = "Select Excel output file location:";
            this.folderBrowserDialogOutputDirectory.RootFolder = System.Environment.SpecialFolder.MyComputer;
            // 
            // QuantitiesBySheetForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(384, 561);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.buttonCalculate);
            this.Controls.Add(this.buttonClose);
            this.Controls.Add(this.groupBoxViewFrames);
            this.Controls.Add(this.groupBoxViewFrameGroups);
            this.Name = "QuantitiesBySheetForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Quantities By Sheet";
            this.Load += new System.EventHandler(this.QuantitiesBySheetForm_Load);
            this.groupBoxViewFrameGroups.ResumeLayout(false);
            this.groupBoxViewFrames.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewFrames)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceViewFrames)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBoxViewFrameGroups;
        private System.Windows.Forms.GroupBox groupBoxViewFrames;
        private System.Windows.Forms.ListBox listBoxViewFrameGroups;
        private System.Windows.Forms.DataGridView dataGridViewFrames;
        private System.Windows.Forms.Button buttonClose;
        private System.Windows.Forms.Button buttonCalculate;
        private System.Windows.Forms.BindingSource bindingSourceViewFrames;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button buttonBrowseOutputDirectory;
        private System.Windows.Forms.TextBox textBoxOutputDirectory;
        private System.Windows.Forms.FolderBrowserDialog folderBrowserDialogOutputDirectory;
        private System.Windows.Forms.CheckBox checkBoxOpenOutputFile;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.DataGridViewTextBoxColumn sheetNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn viewFrameGroupName;
    }
}

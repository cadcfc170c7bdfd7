namespace ObreRo.Forms
{
    partial class RibbonTabEditorForm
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
            components = new System.ComponentModel.Container();
            bindingSourceRibbonTabData = new System.Windows.Forms.BindingSource(components);
            dataGridViewTabs = new System.Windows.Forms.DataGridView();
            label1 = new System.Windows.Forms.Label();
            label2 = new System.Windows.Forms.Label();
            dataGridViewPanels = new System.Windows.Forms.DataGridView();
            bindingSourceRibbonPanelSourceData = new System.Windows.Forms.BindingSource(components);
            btnCancel = new System.Windows.Forms.Button();
            btnOk = new System.Windows.Forms.Button();
            dataGridViewPanelsTextBoxColumnTitle = new System.Windows.Forms.DataGridViewTextBoxColumn();
            dataGridViewPanelsTextBoxColumnDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            dataGridViewTabsTextBoxColumnId = new System.Windows.Forms.DataGridViewTextBoxColumn();
            dataGridViewTabsTextBoxColumnTitle = new System.Windows.Forms.DataGridViewTextBoxColumn();
            btnEdit = new System.Windows.Forms.Button();
            btnAdd = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)bindingSourceRibbonTabData).BeginInit();
            ((System.ComponentModel.ISupportInitialize)dataGridViewTabs).BeginInit();
            ((System.ComponentModel.ISupportInitialize)dataGridViewPanels).BeginInit();
            ((System.ComponentModel.ISupportInitialize)bindingSourceRibbonPanelSourceData).BeginInit();
            SuspendLayout();
            // 
            // bindingSourceRibbonTabData
            // 
            bindingSourceRibbonTabData.DataSource = typeof(TalleRio.Data_Classes.RibbonTabData);
            // 
            // dataGridViewTabs
            // 
            dataGridViewTabs.AllowUserToAddRows = false;
            dataGridViewTabs.AllowUserToDeleteRows = false;
            dataGridViewTabs.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            dataGridViewTabs.AutoGenerateColumns = false;
            dataGridViewTabs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewTabs.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { dataGridViewTabsTextBoxColumnId, dataGridViewTabsTextBoxColumnTitle });
            dataGridViewTabs.DataSource = bindingSourceRibbonTabData;
            dataGridViewTabs.Location = new System.Drawing.Point(12, 32);
            dataGridViewTabs.MultiSelect = false;
            dataGridViewTabs.Name = "dataGridViewTabs";
            dataGridViewTabs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            dataGridViewTabs.Size = new System.Drawing.Size(660, 107);
            dataGridViewTabs.TabIndex = 0;
            dataGridViewTabs.SelectionChanged += dataGridViewTabs_SelectionChanged;
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label1.Location = new System.Drawing.Point(12, 13);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(153, 16);
            label1.TabIndex = 1;
            label1.Text = "Custom Ribbon Tabs";
            // 
            // label2
            // 
            label2.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            label2.AutoSize = true;
            label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            label2.Location = new System.Drawing.Point(12, 158);
            label2.Name = "label2";
            label2.Size = new System.Drawing.Size(165, 16);
            label2.TabIndex = 2;
            label2.Text = "Custom Ribbon Panels";
            // 
            // dataGridViewPanels
            // 
            dataGridViewPanels.AllowUserToAddRows = false;
            dataGridViewPanels.AllowUserToDeleteRows = false;
            dataGridViewPanels.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            dataGridViewPanels.AutoGenerateColumns = false;
            dataGridViewPanels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewPanels.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { dataGridViewPanelsTextBoxColumnTitle, dataGridViewPanelsTextBoxColumnDescription });
            dataGridViewPanels.DataSource = bindingSourceRibbonPanelSourceData;
            dataGridViewPanels.Location = new System.Drawing.Point(13, 177);
            dataGridViewPanels.MultiSelect = false;
            dataGridViewPanels.Name = "dataGridViewPanels";
            dataGridViewPanels.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            dataGridViewPanels.Size = new System.Drawing.Size(659, 343);
            dataGridViewPanels.TabIndex = 3;
            dataGridViewPanels.MouseDoubleClick += dataGridViewPanels_MouseDoubleClick;
            // 
            // bindingSourceRibbonPanelSourceData
            // 
            bindingSourceRibbonPanelSourceData.DataSource = typeof(TalleRio.Data_Classes.RibbonPanelSourceData);
            // 
            // btnCancel
            // 
            btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            btnCancel.Location = new System.Drawing.Point(516, 526);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 4;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += btnCancel_Click;
            // 
            // btnOk
            // 
            btnOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            btnOk.Location = new System.Drawing.Point(597, 526);
            btnOk.Name = "btnOk";
            btnOk.Size = new System.Drawing.Size(75, 23);
            btnOk.TabIndex = 5;
            btnOk.Text = "OK";
            btnOk.UseVisualStyleBackColor = true;
            btnOk.Click += btnOk_Click;
            // 
            // dataGridViewPanelsTextBoxColumnTitle
            // 
            dataGridViewPanelsTextBoxColumnTitle.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewPanelsTextBoxColumnTitle.DataPropertyName = "Title";
            dataGridViewPanelsTextBoxColumnTitle.HeaderText = "Title";
            dataGridViewPanelsTextBoxColumnTitle.MinimumWidth = 150;
            dataGridViewPanelsTextBoxColumnTitle.Name = "dataGridViewPanelsTextBoxColumnTitle";
            dataGridViewPanelsTextBoxColumnTitle.Width = 150;
            // 
            // dataGridViewPanelsTextBoxColumnDescription
            // 
            dataGridViewPanelsTextBoxColumnDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewPanelsTextBoxColumnDescription.DataPropertyName = "Description";
            dataGridViewPanelsTextBoxColumnDescription.HeaderText = "Description";
            dataGridViewPanelsTextBoxColumnDescription.MinimumWidth = 50;
            dataGridViewPanelsTextBoxColumnDescription.Name = "dataGridViewPanelsTextBoxColumnDescription";
            // 
            // dataGridViewTabsTextBoxColumnId
            // 
            dataGridViewTabsTextBoxColumnId.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewTabsTextBoxColumnId.DataPropertyName = "Id";
            dataGridViewTabsTextBoxColumnId.HeaderText = "Id";
            dataGridViewTabsTextBoxColumnId.MinimumWidth = 150;
            dataGridViewTabsTextBoxColumnId.Name = "dataGridViewTabsTextBoxColumnId";
            dataGridViewTabsTextBoxColumnId.Width = 150;
            // 
            // dataGridViewTabsTextBoxColumnTitle
            // 
            dataGridViewTabsTextBoxColumnTitle.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewTabsTextBoxColumnTitle.DataPropertyName = "Title";
            dataGridViewTabsTextBoxColumnTitle.FillWeight = 63.94557F;
            dataGridViewTabsTextBoxColumnTitle.HeaderText = "Title";
            dataGridViewTabsTextBoxColumnTitle.Name = "dataGridViewTabsTextBoxColumnTitle";
            // 
            // btnEdit
            // 
            btnEdit.Location = new System.Drawing.Point(264, 526);
            btnEdit.Name = "btnEdit";
            btnEdit.Size = new System.Drawing.Size(75, 23);
            btnEdit.TabIndex = 6;
            btnEdit.Text = "Edit";
            btnEdit.UseVisualStyleBackColor = true;
            btnEdit.Click += btnEdit_Click;
            // 
            // btnAdd
            // 
            btnAdd.Location = new System.Drawing.Point(345, 526);
            btnAdd.Name = "btnAdd";
            btnAdd.Size = new System.Drawing.Size(75, 23);
            btnAdd.TabIndex = 7;
            btnAdd.Text = "Add";
            btnAdd.UseVisualStyleBackColor = true;
            btnAdd.Click += btnAdd_Click;
            // 
            // RibbonTabEditorForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(684, 561);
            Controls.Add(btnAdd);
            Controls.Add(btnEdit);
            Controls.Add(btnOk);
            Controls.Add(btnCancel);
            Controls.Add(dataGridViewPanels);
            Controls.Add(label2);
            Controls.Add(label1);
            Controls.Add(dataGridViewTabs);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            Name = "RibbonTabEditorForm";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "PELTELIN Ribbon Tab Editor";
            Load += RibbonTabEditorForm_Load;
            ((System.ComponentModel.ISupportInitialize)bindingSourceRibbonTabData).EndInit();
            ((System.ComponentModel.ISupportInitialize)dataGridViewTabs).EndInit();
            ((System.ComponentModel.ISupportInitialize)dataGridViewPanels).EndInit();
            ((System.ComponentModel.ISupportInitialize)bindingSourceRibbonPanelSourceData).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        private System.Windows.Forms.BindingSource bindingSourceRibbonTabData;
        private System.Windows.Forms.DataGridView dataGridViewTabs;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.DataGridView dataGridViewPanels;
        private System.Windows.Forms.BindingSource bindingSourceRibbonPanelSourceData;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTabsTextBoxColumnId;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTabsTextBoxColumnTitle;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewPanelsTextBoxColumnTitle;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewPanelsTextBoxColumnDescription;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.Button btnAdd;
    }
}

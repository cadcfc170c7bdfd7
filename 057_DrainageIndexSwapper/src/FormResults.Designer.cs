namespace DrainageIndexSwapper
{
    partial class FormResults
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.dataGridViewResults = new System.Windows.Forms.DataGridView();
            this.columnFile = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnOld = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnNew = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.buttonClose = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewResults)).BeginInit();
            this.SuspendLayout();
            // dataGridViewResults
            this.dataGridViewResults.AllowUserToAddRows = false;
            this.dataGridViewResults.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.dataGridViewResults.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { this.columnFile, this.columnOld, this.columnNew });
            this.dataGridViewResults.Location = new System.Drawing.Point(12, 12);
            this.dataGridViewResults.Name = "dataGridViewResults";
            this.dataGridViewResults.ReadOnly = true;
            this.dataGridViewResults.Size = new System.Drawing.Size(660, 300);
            // columnFile
            this.columnFile.HeaderText = "File";
            this.columnFile.Name = "columnFile";
            this.columnFile.Width = 300;
            // columnOld
            this.columnOld.HeaderText = "Old Text";
            this.columnOld.Name = "columnOld";
            this.columnOld.Width = 160;
            // columnNew
            this.columnNew.HeaderText = "New Text";
            this.columnNew.Name = "columnNew";
            this.columnNew.Width = 160;
            // buttonClose
            this.buttonClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.buttonClose.Location = new System.Drawing.Point(597, 320);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.Text = "Close";
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // FormResults
            this.CancelButton = this.buttonClose;
            this.ClientSize = new System.Drawing.Size(684, 355);
            this.Controls.Add(this.dataGridViewResults);
            this.Controls.Add(this.buttonClose);
            this.Name = "FormResults";
            this.Text = "Drainage Index Swapper Results";
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewResults)).EndInit();
            this.ResumeLayout(false);
        }

        public System.Windows.Forms.DataGridView dataGridViewResults;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnFile;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnOld;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnNew;
        private System.Windows.Forms.Button buttonClose;
    }
}

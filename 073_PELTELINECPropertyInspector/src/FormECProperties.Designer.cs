using System;

namespace PELTELIN.ECPropertyInspector
{
    partial class FormECProperties
    {


        ///<summary>
        /// Clean up any resources being used.
        ///</summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }




        /* This method is required by MicroStation’s localization. Do not modify. */
        private void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            this.buttonClose = new System.Windows.Forms.Button();
            this.dataGridViewECProperties = new System.Windows.Forms.DataGridView();
            this.AccessString = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Valule = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Type = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.labelPropertyCount = new System.Windows.Forms.Label();
            this.buttonExport = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewECProperties)).BeginInit();
            this.SuspendLayout();
            // 
            // buttonClose
            // 
            this.buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonClose.Location = new System.Drawing.Point(713, 415);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 0;
            this.buttonClose.Text = "Close";
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // dataGridViewECProperties
            // 
            this.dataGridViewECProperties.AllowUserToAddRows = false;
            this.dataGridViewECProperties.AllowUserToDeleteRows = false;
            this.dataGridViewECProperties.AllowUserToOrderColumns = true;
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.dataGridViewECProperties.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
            this.dataGridViewECProperties.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridViewECProperties.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewECProperties.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.AccessString,
            this.Valule,
            this.Type});
            this.dataGridViewECProperties.Location = new System.Drawing.Point(13, 13);
            this.dataGridViewECProperties.Name = "dataGridViewECProperties";
            this.dataGridViewECProperties.ReadOnly = true;
            this.dataGridViewECProperties.Size = new System.Drawing.Size(775, 396);
            this.dataGridViewECProperties.TabIndex = 1;
            // 
            // AccessString
            // 
            this.AccessString.HeaderText = "Property";
            this.AccessString.Name = "AccessString";
            this.AccessString.ReadOnly = true;
            this.AccessString.Width = 71;
            // 
            // Valule
            // 
            this.Valule.HeaderText = "Value";
            this.Valule.Name = "Valule";
            this.Valule.ReadOnly = true;
            this.Valule.Width = 59;
            // 
            // Type
            // 
            this.Type.HeaderText = "Data Type";
            this.Type.Name = "Type";
            this.Type.ReadOnly = true;
            // 
            // labelPropertyCount
            // 
            this.labelPropertyCount.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelPropertyCount.AutoSize = true;
            this.labelPropertyCount.Location = new System.Drawing.Point(93, 425);
            this.labelPropertyCount.Name = "labelPropertyCount";
            this.labelPropertyCount.Size = new System.Drawing.Size(74, 13);
            this.labelPropertyCount.TabIndex = 2;
            this.labelPropertyCount.Text = "Proprty Count:";
            // 
            // buttonExport
            // 
            this.buttonExport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonExport.Location = new System.Drawing.Point(12, 420);
            this.buttonExport.Name = "buttonExport";
            this.buttonExport.Size = new System.Drawing.Size(75, 23);
            this.buttonExport.TabIndex = 3;
            this.buttonExport.Text = "Export";
            this.buttonExport.UseVisualStyleBackColor = true;
            this.buttonExport.Click += new System.EventHandler(this.buttonExport_Click);
            // 
            // FormECProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 450);
            this.Controls.Add(this.buttonExport);
            this.Controls.Add(this.labelPropertyCount);
            this.Controls.Add(this.dataGridViewECProperties);
            this.Controls.Add(this.buttonClose);
            this.Name = "FormECProperties";
            this.Text = "EC Properties";
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewECProperties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Button buttonClose;
        internal System.Windows.Forms.DataGridView dataGridViewECProperties;
        internal System.Windows.Forms.Label labelPropertyCount;
        private System.Windows.Forms.DataGridViewTextBoxColumn AccessString;
        private System.Windows.Forms.DataGridViewTextBoxColumn Valule;
        private System.Windows.Forms.DataGridViewTextBoxColumn Type;
        private System.Windows.Forms.Button buttonExport;
    }
}

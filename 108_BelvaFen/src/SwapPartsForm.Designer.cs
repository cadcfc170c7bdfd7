using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;


namespace BelvaFen
{
    partial class SwapPartsForm
    {
        private static DocumentCollection docCol => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager;
        private static Document doc => docCol.MdiActiveDocument;
        private static TransactionManager tm => doc.Database.TransactionManager;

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
            cmbPartList = new System.Windows.Forms.ComboBox();
            lblPartList = new System.Windows.Forms.Label();
            lblStructure = new System.Windows.Forms.Label();
            cmbStructure = new System.Windows.Forms.ComboBox();
            lblStructurePartFamily = new System.Windows.Forms.Label();
            cmbStructurePartFamily = new System.Windows.Forms.ComboBox();
            lblPipePartFamily = new System.Windows.Forms.Label();
            cmbPipePartFamily = new System.Windows.Forms.ComboBox();
            lblPipe = new System.Windows.Forms.Label();
            cmbPipe = new System.Windows.Forms.ComboBox();
            btnOk = new System.Windows.Forms.Button();
            btnCancel = new System.Windows.Forms.Button();
            SuspendLayout();
            // 
            // cmbPartList
            // 
            cmbPartList.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            cmbPartList.FormattingEnabled = true;
            cmbPartList.Location = new System.Drawing.Point(12, 33);
            cmbPartList.Name = "cmbPartList";
            cmbPartList.Size = new System.Drawing.Size(358, 21);
            cmbPartList.TabIndex = 3;
            cmbPartList.SelectedIndexChanged += cmbPartList_SelectedIndexChanged;
            // 
            // lblPartList
            // 
            lblPartList.AutoSize = true;
            lblPartList.Enabled = false;
            lblPartList.Location = new System.Drawing.Point(12, 13);
            lblPartList.Name = "lblPartList";
            lblPartList.Size = new System.Drawing.Size(45, 13);
            lblPartList.TabIndex = 10;
            lblPartList.Text = "Part List";
            // 
            // lblStructure
            // 
            lblStructure.AutoSize = true;
            lblStructure.Location = new System.Drawing.Point(11, 202);
            lblStructure.Name = "lblStructure";
            lblStructure.Size = new System.Drawing.Size(50, 13);
            lblStructure.TabIndex = 3;
            lblStructure.Text = "Structure";
            // 
            // cmbStructure
            // 
            cmbStructure.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            cmbStructure.FormattingEnabled = true;
            cmbStructure.Location = new System.Drawing.Point(12, 221);
            cmbStructure.Name = "cmbStructure";
            cmbStructure.Size = new System.Drawing.Size(358, 21);
            cmbStructure.TabIndex = 20;
            // 
            // lblStructurePartFamily
            // 
            lblStructurePartFamily.AutoSize = true;
            lblStructurePartFamily.Location = new System.Drawing.Point(11, 154);
            lblStructurePartFamily.Name = "lblStructurePartFamily";
            lblStructurePartFamily.Size = new System.Drawing.Size(104, 13);
            lblStructurePartFamily.TabIndex = 5;
            lblStructurePartFamily.Text = "Structure Part Family";
            // 
            // cmbStructurePartFamily
            // 
            cmbStructurePartFamily.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            cmbStructurePartFamily.FormattingEnabled = true;
            cmbStructurePartFamily.Location = new System.Drawing.Point(12, 174);
            cmbStructurePartFamily.Name = "cmbStructurePartFamily";
            cmbStructurePartFamily.Size = new System.Drawing.Size(358, 21);
            cmbStructurePartFamily.TabIndex = 4;
            cmbStructurePartFamily.SelectedIndexChanged += cmbStructurePartFamily_SelectedIndexChanged;
            // 
            // lblPipePartFamily
            // 
            lblPipePartFamily.AutoSize = true;
            lblPipePartFamily.Location = new System.Drawing.Point(12, 60);
            lblPipePartFamily.Name = "lblPipePartFamily";
            lblPipePartFamily.Size = new System.Drawing.Size(82, 13);
            lblPipePartFamily.TabIndex = 7;
            lblPipePartFamily.Text = "Pipe Part Family";
            // 
            // cmbPipePartFamily
            // 
            cmbPipePartFamily.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            cmbPipePartFamily.FormattingEnabled = true;
            cmbPipePartFamily.Location = new System.Drawing.Point(13, 80);
            cmbPipePartFamily.Name = "cmbPipePartFamily";
            cmbPipePartFamily.Size = new System.Drawing.Size(358, 21);
            cmbPipePartFamily.TabIndex = 6;
            cmbPipePartFamily.SelectedIndexChanged += cmbPipePartFamily_SelectedIndexChanged;
            // 
            // lblPipe
            // 
            lblPipe.AutoSize = true;
            lblPipe.Location = new System.Drawing.Point(11, 107);
            lblPipe.Name = "lblPipe";
            lblPipe.Size = new System.Drawing.Size(28, 13);
            lblPipe.TabIndex = 9;
            lblPipe.Text = "Pipe";
            // 
            // cmbPipe
            // 
            cmbPipe.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            cmbPipe.FormattingEnabled = true;
            cmbPipe.Location = new System.Drawing.Point(12, 127);
            cmbPipe.Name = "cmbPipe";
            cmbPipe.Size = new System.Drawing.Size(358, 21);
            cmbPipe.TabIndex = 8;
            // 
            // btnOk
            // 
            btnOk.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            btnOk.Location = new System.Drawing.Point(51, 257);
            btnOk.Name = "btnOk";
            btnOk.Size = new System.Drawing.Size(132, 34);
            btnOk.TabIndex = 1;
            btnOk.Text = "OK";
            btnOk.UseVisualStyleBackColor = true;
            btnOk.Click += btnOk_Click;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            btnCancel.Location = new System.Drawing.Point(195, 257);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(132, 34);
            btnCancel.TabIndex = 2;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += btnCancel_Click;
            // 
            // SwapPartsForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(384, 303);
            Controls.Add(btnCancel);
            Controls.Add(btnOk);
            Controls.Add(lblPipe);
            Controls.Add(cmbPipe);
            Controls.Add(lblPipePartFamily);
            Controls.Add(cmbPipePartFamily);
            Controls.Add(lblStructurePartFamily);
            Controls.Add(cmbStructurePartFamily);
            Controls.Add(lblStructure);
            Controls.Add(cmbStructure);
            Controls.Add(lblPartList);
            Controls.Add(cmbPartList);
            MaximumSize = new System.Drawing.Size(800, 342);
            MinimumSize = new System.Drawing.Size(400, 342);
            Name = "SwapPartsForm";
            Text = "Swap Parts";
            Load += SwapPartsForm_Load;
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion
        private System.Windows.Forms.Label lblPartList;
        private System.Windows.Forms.Label lblStructure;
        private System.Windows.Forms.Label lblStructurePartFamily;
        private System.Windows.Forms.Label lblPipePartFamily;

        private System.Windows.Forms.Label lblPipe;
        internal System.Windows.Forms.ComboBox cmbPartList;
        internal System.Windows.Forms.ComboBox cmbStructurePartFamily;
        internal System.Windows.Forms.ComboBox cmbStructure;
        internal System.Windows.Forms.ComboBox cmbPipePartFamily;
        internal System.Windows.Forms.ComboBox cmbPipe;
        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.Button btnOk;
        internal System.Windows.Forms.Button btnCancel;
    }
}

#region

using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.Reporting.WinForms;

#endregion

namespace GalviVio
{
    partial class ReportViewerForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;
        private BindingSource QuantityTakeoffReportDataBindingSource;
        private Panel panel1;
        private ReportViewer reportViewer;
        private Button btnCreateTrnsportFile;
        private ComboBox comboBoxReportType;
        private Label label1;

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
            Microsoft.Reporting.WinForms.ReportDataSource reportDataSource = new Microsoft.Reporting.WinForms.ReportDataSource();
            this.QuantityTakeoffReportDataBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.panel1 = new System.Windows.Forms.Panel();
            this.reportViewer = new Microsoft.Reporting.WinForms.ReportViewer();
            this.btnCreateTrnsportFile = new System.Windows.Forms.Button();
            this.comboBoxReportType = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.QuantityTakeoffReportDataBindingSource)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // QuantityTakeoffReportDataBindingSource
            // 
            this.QuantityTakeoffReportDataBindingSource.DataMember = "QuantityTakeoffReportData";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.reportViewer);
            this.panel1.Controls.Add(this.btnCreateTrnsportFile);
            this.panel1.Controls.Add(this.comboBoxReportType);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(1314, 712);
            this.panel1.TabIndex = 1;
            // 
            // reportViewer
            // 
            reportDataSource.Name = "QuantityTakeoffReportDataSet";
            reportDataSource.Value = this.QuantityTakeoffReportDataBindingSource;
            this.reportViewer.LocalReport.DataSources.Add(reportDataSource);
            this.reportViewer.LocalReport.ReportEmbeddedResource = "GalviVio.Reports.QuantityTakeoffReport.rdlc";
            this.reportViewer.Location = new System.Drawing.Point(15, 12);
            this.reportViewer.Name = "reportViewer";
            this.reportViewer.ServerReport.BearerToken = null;
            this.reportViewer.Size = new System.Drawing.Size(1287, 659);
            this.reportViewer.TabIndex = 4;
            // 
            // btnCreateTrnsportFile
            // 
            this.btnCreateTrnsportFile.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnCreateTrnsportFile.Location = new System.Drawing.Point(574, 677);
            this.btnCreateTrnsportFile.Name = "btnCreateTrnsportFile";
            this.btnCreateTrnsportFile.Size = new System.Drawing.Size(150, 30);
            this.btnCreateTrnsportFile.TabIndex = 3;
            this.btnCreateTrnsportFile.Text = "Create TRNS*PORT File";
            this.btnCreateTrnsportFile.UseVisualStyleBackColor = true;
            this.btnCreateTrnsportFile.Click += new System.EventHandler(this.btnCreateTrnsportFile_Click);
            // 
            // comboBoxReportType
            // 
            this.comboBoxReportType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.comboBoxReportType.FormattingEnabled = true;
            this.comboBoxReportType.Items.AddRange(new object[] {
            "Area Takeoff Report",
            "Count Takeoff Report",
            "Linear Takeoff Report",
            "Volume Takeoff Report"});
            this.comboBoxReportType.Location = new System.Drawing.Point(139, 683);
            this.comboBoxReportType.Name = "comboBoxReportType";
            this.comboBoxReportType.Size = new System.Drawing.Size(200, 21);
            this.comboBoxReportType.TabIndex = 2;
            this.comboBoxReportType.SelectedIndexChanged += new System.EventHandler(this.comboBoxReportType_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(12, 686);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(121, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Select Report Type:";
            // 
            // ReportViewerForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(1314, 712);
            this.Controls.Add(this.panel1);
            this.Name = "ReportViewerForm";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "PELTELIN Takeoff Manager - Report Viewer";
            this.Load += new System.EventHandler(this.ReportViewerForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.QuantityTakeoffReportDataBindingSource)).EndInit();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
    }
}

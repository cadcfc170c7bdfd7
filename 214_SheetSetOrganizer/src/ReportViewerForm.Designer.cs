using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.Reporting.WinForms;
using PELTELIN.CADD.Civil3D;
namespace SheetSetOrganizer
{
    public class ReportViewerForm : Form
    {
        public ReportViewerForm()
        {
            InitializeComponent();
        }

        public ReportViewerForm(List<ECSO_SheetData> sheetDataListIn, string reportNameIn)
        {
            InitializeComponent();
            reportName = reportNameIn;
            if (reportName == "All Sheets Report") { allSheetsDataList = sheetDataListIn; }
            else if (reportName == "Missing Plot Files Report") { missingPlotFilesList = sheetDataListIn; }
            else if (reportName == "Out-of-Date Plot Files Report") { outOfDatePlotFilesList = sheetDataListIn; }
        }

        public ReportViewerForm(List<SheetSetOrganizerCore.ValidationErrorReportData> validationErrorReportDataListIn)
        {
            InitializeComponent();
            reportName = "Validation Error Report";
            validationErrorReportDataList = validationErrorReportDataListIn;
        }

        public ReportViewerForm(List<PlottedSheetsReportData> plottedSheetsReportDataListIn)
        {
            InitializeComponent();
            reportName = "Plotted Files Report";
            plottedSheetsReportDataList = plottedSheetsReportDataListIn;
        }

        public ReportViewerForm(List<PlottedSheetsErrorReportData> plottedSheetsErrorReportDataIn)
        {
            InitializeComponent();
            reportName = "Plotted Files Error Report";
            plottedSheetsErrorReportDataList = plottedSheetsErrorReportDataIn;
        }

        private string reportName = "";
        private List<ECSO_SheetData> allSheetsDataList = new List<ECSO_SheetData>();
        private List<ECSO_SheetData> missingPlotFilesList = new List<ECSO_SheetData>();
        private List<ECSO_SheetData> outOfDatePlotFilesList = new List<ECSO_SheetData>();
        private List<SheetSetOrganizerCore.ValidationErrorReportData> validationErrorReportDataList = new List<SheetSetOrganizerCore.ValidationErrorReportData>();
        private List<PlottedSheetsReportData> plottedSheetsReportDataList = new List<PlottedSheetsReportData>();
        private List<PlottedSheetsErrorReportData> plottedSheetsErrorReportDataList = new List<PlottedSheetsErrorReportData>();

        private void ReportViewerForm_Load(object sender, EventArgs e)
        {
            try
            {

                SheetSetReportViewer.Reset();
                SheetSetReportViewer.ProcessingMode = ProcessingMode.Local;
                SheetSetReportViewer.LocalReport.DataSources.Clear();
                if (reportName == "Validation Error Report")
                {
                    SheetSetReportViewer.LocalReport.ReportEmbeddedResource = "SheetSetOrganizer.Report_Files.ValidationErrorReport.rdlc";
                    ValidationErrorReportBindingSource.DataSource = validationErrorReportDataList;
                    SheetSetReportViewer.LocalReport.DataSources.Add(new ReportDataSource("ValidationErrorReportData", ValidationErrorReportBindingSource));
                }
                else if (reportName == "Plotted Files Report")
                {
                    SheetSetReportViewer.LocalReport.ReportEmbeddedResource = "SheetSetOrganizer.Report_Files.PlottedSheetsReport.rdlc";
                    PlottedSheetsReportBindingSource.DataSource = plottedSheetsReportDataList;
                    SheetSetReportViewer.LocalReport.DataSources.Add(new ReportDataSource("PlottedSheetsReportData", PlottedSheetsReportBindingSource));
                }
                else if (reportName == "Plotted Files Error Report")
                {
                    SheetSetReportViewer.LocalReport.ReportEmbeddedResource = "SheetSetOrganizer.Report_Files.PlottedSheetsErrorReport.rdlc";
                    PlottedSheetsErrorReportBindingSource.DataSource = plottedSheetsErrorReportDataList;
                    SheetSetReportViewer.LocalReport.DataSources.Add(new ReportDataSource("PlottedSheetsErrorReportData", PlottedSheetsErrorReportBindingSource));
                }
                else if (reportName == "All Sheets Report")
                {
                    SheetSetReportViewer.LocalReport.ReportEmbeddedResource = "SheetSetOrganizer.Report_Files.AllSheetsReport.rdlc";
                    AllSheetsReportBindingSource.DataSource = allSheetsDataList;
                    SheetSetReportViewer.LocalReport.DataSources.Add(new ReportDataSource("ECSO_AutoCAD_Library_ECSO_SheetData", AllSheetsReportBindingSource));
                }
                else if (reportName == "Missing Plot Files Report")
                {
                    SheetSetReportViewer.LocalReport.ReportEmbeddedResource = "SheetSetOrganizer.Report_Files.MissingPlotFilesReport.rdlc";
                    MissingPlotFilesReportBindingSource.DataSource = missingPlotFilesList;
                    SheetSetReportViewer.LocalReport.DataSources.Add(new ReportDataSource("ECSO_AutoCAD_Library_ECSO_SheetData", MissingPlotFilesReportBindingSource));
                }
                else if (reportName == "Out-of-Date Plot Files Report")
                {
                    SheetSetReportViewer.LocalReport.ReportEmbeddedResource = "SheetSetOrganizer.Report_Files.OutOfDatePlotFilesReport.rdlc";
                    OutOfDatePlotFilesReportBindingSource.DataSource = outOfDatePlotFilesList;
                    SheetSetReportViewer.LocalReport.DataSources.Add(new ReportDataSource("ECSO_AutoCAD_Library_ECSO_SheetData", OutOfDatePlotFilesReportBindingSource));
                }

                SheetSetReportViewer.LocalReport.DisplayName = reportName;

                SheetSetReportViewer.LocalReport.Refresh();
                SheetSetReportViewer.RefreshReport();
            }
            catch (Exception the) { string mess = the.Message; }
        }

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            ReportDataSource reportDataSource1 = new ReportDataSource();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportViewerForm));
            this.SheetSetReportViewer = new ReportViewer();
            this.AllSheetsReportBindingSource = new BindingSource(this.components);
            this.PlottedSheetsReportBindingSource = new BindingSource(this.components);
            this.MissingPlotFilesReportBindingSource = new BindingSource(this.components);
            this.OutOfDatePlotFilesReportBindingSource = new BindingSource(this.components);
            this.PlottedSheetsErrorReportBindingSource = new BindingSource(this.components);
            this.ValidationErrorReportBindingSource = new BindingSource(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.AllSheetsReportBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PlottedSheetsReportBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.MissingPlotFilesReportBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.OutOfDatePlotFilesReportBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PlottedSheetsErrorReportBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ValidationErrorReportBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // SheetSetReportViewer
            // 
            this.SheetSetReportViewer.Dock = DockStyle.Fill;
            reportDataSource1.Name = "ECSO_SheetData";
            reportDataSource1.Value = null;
            this.SheetSetReportViewer.LocalReport.DataSources.Add(reportDataSource1);
            this.SheetSetReportViewer.LocalReport.ReportEmbeddedResource = "SheetSetOrganizer.Reports.SheetSetReport.rdlc";
            this.SheetSetReportViewer.Location = new System.Drawing.Point(0, 0);
            this.SheetSetReportViewer.Name = "SheetSetReportViewer";
            this.SheetSetReportViewer.Size = new System.Drawing.Size(784, 562);
            this.SheetSetReportViewer.TabIndex = 0;
            // 
            // AllSheetsReportBindingSource
            // 
            this.AllSheetsReportBindingSource.AllowNew = true;
            // 
            // OutOfDatePlotFilesReportBindingSource
            // 
            this.OutOfDatePlotFilesReportBindingSource.DataSource = typeof(ECSO_SheetData);
            // 
            // ReportViewerForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 562);
            this.Controls.Add(this.SheetSetReportViewer);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "ReportViewerForm";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Report Viewer";
            this.TopMost = true;
            this.Load += new EventHandler(this.ReportViewerForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.AllSheetsReportBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PlottedSheetsReportBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.MissingPlotFilesReportBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.OutOfDatePlotFilesReportBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PlottedSheetsErrorReportBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ValidationErrorReportBindingSource)).EndInit();
            this.ResumeLayout(false);
        }

        private ReportViewer SheetSetReportViewer;
        private BindingSource AllSheetsReportBindingSource;
        private BindingSource PlottedSheetsReportBindingSource;
        private BindingSource MissingPlotFilesReportBindingSource;
        private BindingSource OutOfDatePlotFilesReportBindingSource;
        private BindingSource PlottedSheetsErrorReportBindingSource;
        private BindingSource ValidationErrorReportBindingSource;

    }
    public class PlottedSheetsErrorReportData : PlottedSheetsReportData
    {
        public string ErrorMessage
        {
            get { return errorMessage; }
            set { errorMessage = value; }
        }

        public string MessageString
        {
            get { return messageString; }
            set { messageString = value; }        
        }

        private string errorMessage = "";
        private string messageString = "";
    }
    public class ValidationErrorReportData
    {
        public string ErrorType
        {
            get { return errorType; }
            set { errorType = value; }
        }
        public string ErrorMessage
        {
            get { return errorMessage; }
            set { errorMessage = value; }
        }
        public string DstFilePath
        {
            get { return dstFilePath; }
            set { dstFilePath = value; }
        }
        public string DwgFilePath
        {
            get { return dwgFilePath; }
            set { dwgFilePath = value; }
        }
        public string OutputFilePath
        {
            get { return outputFilePath; }
            set { outputFilePath = value; }
        }
        public string OriginalComponentName
        {
            get { return originalComponentName; }
            set { originalComponentName = value; }
        }
        public string OriginalSheetName
        {
            get { return originalSheetName; }
            set { originalSheetName = value; }
        }
        public string OriginalSheetTitle
        {
            get { return originalSheetTitle; }
            set { originalSheetTitle = value; }
        }
        public string OriginalSheetNumber
        {
            get { return originalSheetNumber; }
            set { originalSheetNumber = value; }
        }
        public string ComponentName
        {
            get { return componentName; }
            set { componentName = value; }
        }
        public string SheetName
        {
            get { return sheetName; }
            set { sheetName = value; }
        }
        public string SheetTitle
        {
            get { return sheetTitle; }
            set { sheetTitle = value; }
        }
        public string SheetNumber
        {
            get { return sheetNumber; }
            set { sheetNumber = value; }
        }
        public string SheetDescription
        {
            get { return sheetDescription; }
            set { sheetDescription = value; }
        }
        public string DesignCheckedBy
        {
            get { return designCheckedBy; }
            set { designCheckedBy = value; }
        }
        public string DesignedBy
        {
            get { return designedBy; }
            set { designedBy = value; }
        }
        public string DrawingCheckedBy
        {
            get { return drawingCheckedBy; }
            set { drawingCheckedBy = value; }
        }
        public string DrawnBy
        {
            get { return drawnBy; }
            set { drawnBy = value; }
        }
        private string errorType = "";
        private string errorMessage = "";
        private string dstFilePath = " ";
        private string dwgFilePath = " ";
        private string outputFilePath = " ";
        private string componentName = " ";
        private string sheetNumber = " ";
        private string sheetTitle = " ";
        private string sheetName = " ";
        private string sheetDescription = " ";

        private string originalComponentName = " ";
        private string originalSheetNumber = " ";
        private string originalSheetTitle = " ";
        private string originalSheetName = " ";

        private string designCheckedBy = " ";
        private string designedBy = " ";
        private string drawingCheckedBy = " ";
        private string drawnBy = " ";
    }
}

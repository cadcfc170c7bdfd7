/*
 * Shows quantity takeoff data in a local report viewer and lets the user switch the report type or
 * open the transport export dialog. The constructor stores the takeoff data and the upper-case
 * flag. Each time a report type is chosen, including the one set when the form loads, the viewer's
 * definition, parameter and data source are rebuilt from scratch. The loader builds the report
 * rows from the stored data, the combo box text and the flag.
 */
#region

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PELTELIN.CADD.Reports;
using GalviVio.Data_Classes;
using GalviVio.Data_Loaders;
using Microsoft.Reporting.WinForms;

#endregion

namespace GalviVio
{
    public partial class ReportViewerForm : Form
    {
        private readonly QuantityTakeoffData _quantityTakeoffData;
        private readonly bool _outputUpperCase;

        public ReportViewerForm(QuantityTakeoffData quantityTakeoffDataIn, bool outputUpperCaseIn)
        {
            InitializeComponent();

            _quantityTakeoffData = quantityTakeoffDataIn;
            _outputUpperCase = outputUpperCaseIn;
        }

        private void ReportViewerForm_Load(object sender, EventArgs e)
        {
            // Moving the index from its initial -1 to 0 fires SelectedIndexChanged, which loads
            // the first listed type (Area) before this refresh.
            comboBoxReportType.SelectedIndex = 0;
            reportViewer.RefreshReport();
        }

        private void LoadTakeoffReport()
        {
            try
            {
                List<QuantityTakeoffReportData> quantityTakeoffReportData =
                    QuantityTakeoffReportDataDataLoader.GetQuantityTakeoffReportData(_quantityTakeoffData,
                        comboBoxReportType.Text, _outputUpperCase);

                // Reset discards the previous definition and data sources, so the mode, resource
                // and data source must all be set again after it. The parameter can only be set
                // once the definition is assigned.
                reportViewer.Reset();
                reportViewer.ProcessingMode = ProcessingMode.Local;
                reportViewer.LocalReport.DataSources.Clear();
                reportViewer.LocalReport.ReportEmbeddedResource = "GalviVio.Reports.QuantityTakeoffReport.rdlc";
                SetReportParameters();

                QuantityTakeoffReportDataBindingSource.DataSource = quantityTakeoffReportData;
                // This name has to match the dataset name used in the report definition, the same
                // one the designer registers.
                reportViewer.LocalReport.DataSources.Add(new ReportDataSource("QuantityTakeoffReportDataSet", QuantityTakeoffReportDataBindingSource));

                reportViewer.RefreshReport();
            }
            catch (Exception e)
            {
                MessageBox.Show(
                    "Error: Unable to Load Takeoff Report!" + "\n\n" +
                    "Message: " + e.Message + "\n" +
                    "Inner Exception: " + e.InnerException + "\n" +
                    "Source: " + e.Source + "\n" +
                    "Stack Trace: " + e.StackTrace + "\n" +
                    "Target Site: " + e.TargetSite + "\n" +
                    "e.ToString(): " + e + "\n",
                    "LoadTakeoffReport",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
        }

        private void SetReportParameters()
        {
            reportViewer.LocalReport.SetParameters(new ReportParameter("ReportType", comboBoxReportType.Text));
        }

        private void comboBoxReportType_SelectedIndexChanged(object sender, EventArgs e)
        {
            LoadTakeoffReport();
        }

        private void btnCreateTrnsportFile_Click(object sender, EventArgs e)
        {
            // The dialog receives the whole takeoff data rather than the filtered report rows, and
            // blocks this form until it closes.
            TrnsportExportForm trnsportExportForm = new TrnsportExportForm(_quantityTakeoffData);
            trnsportExportForm.ShowDialog();
        }
    }
}

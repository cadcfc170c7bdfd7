/*
 * Computes a summary table for one report definition and one alignment and shows its rows. On Load
 * it fills the alignment list, "All" first and then the model's alignments. It also fills the
 * report list from SummaryReportDefinitionsFilePath, and the reports field holds the definitions
 * in the same order as the report combo box. Compute picks the definition by index and fetches the
 * matching elements. It runs the same four-step pipeline as the extractor on that list and turns
 * the result into rows through SummaryTableDataLoader.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using PELTELIN.CADD.Bentley.Connect;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Reports.Xml.Data;

namespace MSCETakeoffManager
{
    /// <summary>
    /// The quantity takeoff manager: a summary report (from the asset manager's SummaryReportDefinitions.xml) and an
    /// alignment ("All" or one of the model's); Compute takes the report's pay-item elements along that alignment, reads
    /// their pay items from the catalog, measures them, applies their overrides, computes their quantities and lists the
    /// summary table rows (upper case when asked).
    /// </summary>
    public class QuantityTakeoffManagerForm : Form
    {
        private readonly ComboBox comboBoxReports = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Left = 100, Top = 10, Width = 250 };
        private readonly ComboBox comboBoxAlignments = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Left = 100, Top = 40, Width = 250 };
        private readonly CheckBox checkBoxIncludeReferences = new CheckBox { Text = "Include references", Left = 370, Top = 10, Width = 160 };
        private readonly CheckBox checkBoxUpperCase = new CheckBox { Text = "Upper case", Left = 370, Top = 40, Width = 160 };
        private readonly Button buttonCompute = new Button { Text = "Compute", Left = 610, Top = 8, Width = 90 };
        private readonly Button buttonClose = new Button { Text = "Close", Left = 610, Top = 38, Width = 90, DialogResult = DialogResult.Cancel };
        private readonly DataGridView dataGridViewSummary = new DataGridView { Left = 10, Top = 70, Width = 690, Height = 300, ReadOnly = true, AllowUserToAddRows = false };
        /// <summary>
        /// Starts empty so that a failed load still leaves a list to walk, and the report combo box
        /// then stays empty.
        /// </summary>
        private List<SummaryReportDefinition> reports = new List<SummaryReportDefinition>();

        public QuantityTakeoffManagerForm()
        {
            Text = "Quantity Takeoff Manager";
            ClientSize = new Size(710, 380);
            CancelButton = buttonClose;
            Controls.Add(new Label { Text = "Report:", Left = 10, Top = 13, Width = 85 });
            Controls.Add(new Label { Text = "Alignment:", Left = 10, Top = 43, Width = 85 });
            Controls.AddRange(new Control[] { comboBoxReports, comboBoxAlignments, checkBoxIncludeReferences, checkBoxUpperCase, buttonCompute, buttonClose, dataGridViewSummary });
            foreach (string column in new[] { "Pay Item", "Description", "Alignment", "Begin Station", "End Station", "Side", "Quantity", "Unit" })
            {
                dataGridViewSummary.Columns.Add(column.Replace(" ", ""), column);
            }
            buttonCompute.Click += buttonCompute_Click;
            // The alignments and reports are read from the model and the definitions file each
            // time the form loads.
            Load += QuantityTakeoffManagerForm_Load;
        }

        /// <summary>
        /// The summary report definitions: SummaryReportDefinitions.xml in the asset manager folder
        /// (PELTELIN_ASSETMANAGER, else the organisation's).
        /// </summary>
        internal static string SummaryReportDefinitionsFilePath
        {
            get
            {
                // A defined PELTELIN_ASSETMANAGER configuration variable takes precedence, joined
                // to the file name with Path.Combine.
                if (ConfigurationManager.IsVariableDefined("PELTELIN_ASSETMANAGER"))
                    return Path.Combine(ConfigurationManager.GetVariable("PELTELIN_ASSETMANAGER"), "SummaryReportDefinitions.xml");
                // This path is joined by plain concatenation, so it is only well-formed when
                // OrganizationDirectoryReg ends with a separator.
                return PELTELINConnect2026Environment.OrganizationDirectoryReg + @"PELTELIN\Asset Manager\SummaryReportDefinitions.xml";
            }
        }

        private void QuantityTakeoffManagerForm_Load(object sender, EventArgs e)
        {
            comboBoxAlignments.Items.Add("All");
            foreach (var alignment in Alignments.GetAlignments())
            {
                comboBoxAlignments.Items.Add(alignment.Name);
            }
            // Index 0 always exists because "All" was added first, so "All" is the default choice.
            comboBoxAlignments.SelectedIndex = 0;

            try
            {
                reports = SummaryReportDefinitionsXmlData.GetSummaryReportDefinitions(SummaryReportDefinitionsFilePath).ReportDefinitions;
            }
            catch (Exception ex)
            {
                // The message names the path tried, and reports keeps its earlier value, which is
                // empty on the form's first load.
                MessageBox.Show("Unable to load the summary report definitions from " + SummaryReportDefinitionsFilePath + "\n\n" + ex.Message, Text,
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            foreach (SummaryReportDefinition report in reports)
            {
                comboBoxReports.Items.Add(report.ReportName);
            }
            // With no definitions nothing is selected, and Compute then returns right after
            // clearing the grid.
            if (comboBoxReports.Items.Count > 0)
                comboBoxReports.SelectedIndex = 0;
        }

        private void buttonCompute_Click(object sender, EventArgs e)
        {
            dataGridViewSummary.Rows.Clear();
            if (comboBoxReports.SelectedIndex < 0)
                return;
            // The combo box items were added from reports in order, so the selected index picks
            // the matching definition.
            SummaryReportDefinition report = reports[comboBoxReports.SelectedIndex];
            // The alignment name is passed as shown, "All" included.
            List<ElementQuantityData> elementQuantityDataList = QuantityTakeoffManager.GetElementQuantityData((string)comboBoxAlignments.SelectedItem, report, checkBoxIncludeReferences.Checked);
            try
            {
                PayItemXmlDataLoader.LoadPayItemData(elementQuantityDataList);
                QuantityTakeoffManager.LoadElementGeometricData(elementQuantityDataList);
                QuantityTakeoffManager.ApplyComputeMethodOverrides(elementQuantityDataList);
                QuantityTakeoffManager.ComputePayItemQuantities(elementQuantityDataList);
            }
            catch (Exception ex)
            {
                // On a pipeline error the return leaves the grid empty, since it was cleared at
                // the start.
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // The upper-case choice is passed to the loader, which builds the rows. Quantities
            // print with at most two decimals and a dot, so 10.5 shows as "10.5".
            foreach (SummaryTableData row in SummaryTableDataLoader.GetSummaryTableData(elementQuantityDataList, checkBoxUpperCase.Checked))
            {
                dataGridViewSummary.Rows.Add(row.PayItemNumber, row.PayItemDescription, row.AlignmentName, row.BeginStation, row.EndStation, row.Side,
                    row.QuantityP.ToString("0.##", CultureInfo.InvariantCulture), row.UnitOfMeasure);
            }
        }
    }
}

using System;
using System.IO;
using System.Windows.Forms;
using PELTELIN.CADD.Reports.Xml.Data;

namespace SummaryReportsManager
{
    /// <summary>
    /// The summary reports manager's window, opened by SummaryReportsManager.exe and by the CE add-in's key-in with
    /// the workset root and the summary report definitions file: lists the reports the file defines (name, sort
    /// order, pay item group, pay item count). An empty or missing definitions file lists none.
    /// </summary>
    public class SummaryReportsManagerForm : Form
    {
        public readonly Label labelWorksetRoot = new Label { Dock = DockStyle.Top, AutoSize = false, Height = 20 };
        public readonly Label labelDefinitionsFile = new Label { Dock = DockStyle.Top, AutoSize = false, Height = 20 };
        public readonly ListView listViewReports = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
        private readonly Button buttonClose = new Button { Text = "Close", Dock = DockStyle.Bottom };

        public SummaryReportsManagerForm(string worksetRoot, string definitionsFile)
        {
            WorksetRoot = worksetRoot;
            DefinitionsFile = definitionsFile;
            Text = "Summary Reports Manager";
            Width = 640;
            Height = 400;
            listViewReports.Columns.Add("Report", 240);
            listViewReports.Columns.Add("Sort Order", 80);
            listViewReports.Columns.Add("Pay Item Group", 120);
            listViewReports.Columns.Add("Pay Items", 80);
            buttonClose.Click += (s, e) => Close();
            Controls.Add(listViewReports);
            Controls.Add(labelDefinitionsFile);
            Controls.Add(labelWorksetRoot);
            Controls.Add(buttonClose);
            labelWorksetRoot.Text = "Workset: " + worksetRoot;
            labelDefinitionsFile.Text = "Definitions: " + definitionsFile;
            LoadDefinitions();
        }

        public string WorksetRoot { get; }
        public string DefinitionsFile { get; }

        /// <summary>The report definitions read from DefinitionsFile (none when it is empty or missing).</summary>
        public SummaryReportDefinitionsXmlData Definitions { get; private set; } = new SummaryReportDefinitionsXmlData();

        private void LoadDefinitions()
        {
            listViewReports.Items.Clear();
            if (string.IsNullOrEmpty(DefinitionsFile) || !File.Exists(DefinitionsFile))
                return;
            Definitions = SummaryReportDefinitionsXmlData.GetSummaryReportDefinitions(DefinitionsFile);
            foreach (SummaryReportDefinition report in Definitions.ReportDefinitions)
            {
                listViewReports.Items.Add(new ListViewItem(new[]
                {
                    report.ReportName, report.SortOrder, report.PayItems.GroupId, report.PayItems.PayItemNumbers.Count.ToString()
                }));
            }
        }
    }
}

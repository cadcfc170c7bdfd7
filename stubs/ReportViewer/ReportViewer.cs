// Stand-in for Microsoft.Reporting.WinForms.ReportViewer: the report viewer control. RefreshReport processes the local
// report (see LocalReport) and lists its rows in a grid, one grid column a field; a processing error is shown in the
// viewer's message line, as the real control shows it in place of the report.
using System;
using System.Linq;
using System.Windows.Forms;

namespace Microsoft.Reporting.WinForms
{
    public class ReportViewer : UserControl
    {
        private readonly DataGridView grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
        private readonly Label message = new Label { Dock = DockStyle.Top, AutoSize = false, Height = 20 };

        public ReportViewer()
        {
            Controls.Add(grid);
            Controls.Add(message);
        }

        public LocalReport LocalReport { get; private set; } = new LocalReport();
        public ServerReport ServerReport { get; } = new ServerReport();
        public ProcessingMode ProcessingMode { get; set; } = ProcessingMode.Local;

        /// <summary>The processing error shown in place of the report ("" when the report was processed).</summary>
        public string ErrorMessage => message.Text;

        /// <summary>The listed rows.</summary>
        public DataGridView Grid => grid;

        /// <summary>Drops the report definition, its data sources and parameters.</summary>
        public void Reset()
        {
            LocalReport = new LocalReport();
            grid.Columns.Clear();
            message.Text = "";
        }

        public void RefreshReport()
        {
            grid.Rows.Clear();
            grid.Columns.Clear();
            message.Text = "";
            if (string.IsNullOrEmpty(LocalReport.ReportEmbeddedResource) && string.IsNullOrEmpty(LocalReport.ReportPath)) return;
            try
            {
                foreach (var dataSet in LocalReport.Rows())
                {
                    foreach (var row in dataSet.Value)
                    {
                        foreach (var field in row.Keys.Where(k => !grid.Columns.Contains(k))) grid.Columns.Add(field, field);
                        grid.Rows.Add(grid.Columns.Cast<DataGridViewColumn>().Select(c => row.TryGetValue(c.Name, out var v) ? v : null).ToArray());
                    }
                }
            }
            catch (Exception e)
            {
                message.Text = e.Message;
            }
        }
    }
}

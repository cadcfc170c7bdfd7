// Stand-in for Microsoft.Reporting.WinForms.ReportDataSource: the rows (a list or binding source) handed to the
// report's data set of the same name.
namespace Microsoft.Reporting.WinForms
{
    public class ReportDataSource
    {
        public ReportDataSource() { }
        public ReportDataSource(string name) { Name = name; }
        public ReportDataSource(string name, object dataSourceValue) { Name = name; Value = dataSourceValue; }

        public string Name { get; set; }
        public object Value { get; set; }
    }
}

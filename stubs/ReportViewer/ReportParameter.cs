// Stand-in for Microsoft.Reporting.WinForms.ReportParameter: a named report parameter and its values.
using System.Collections.Specialized;

namespace Microsoft.Reporting.WinForms
{
    public class ReportParameter
    {
        public ReportParameter() { }
        public ReportParameter(string name) { Name = name; }
        public ReportParameter(string name, string value) { Name = name; Values.Add(value); }

        public string Name { get; set; }
        public StringCollection Values { get; } = new StringCollection();
    }
}

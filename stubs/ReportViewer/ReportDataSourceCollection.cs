// Stand-in for Microsoft.Reporting.WinForms.ReportDataSourceCollection: a local report's data sources.
using System.Collections.ObjectModel;

namespace Microsoft.Reporting.WinForms
{
    public sealed class ReportDataSourceCollection : Collection<ReportDataSource>
    {
    }
}

// Stand-in for Microsoft.Reporting.WinForms.ProcessingMode: where a report is processed (only Local runs here).
namespace Microsoft.Reporting.WinForms
{
    public enum ProcessingMode
    {
        Local,
        Remote
    }
}

// Stand-in for Microsoft.Reporting.WinForms.ServerReport: a report on a report server (none is reached here; only the
// settings the parts' designers assign).
namespace Microsoft.Reporting.WinForms
{
    public sealed class ServerReport
    {
        public string BearerToken { get; set; }
    }
}

// Stand-in for the spreadsheet program's COM interface Application (Microsoft.Office.Interop.Excel), which
// ApplicationClass implements.
namespace Microsoft.Office.Interop.Excel
{
    public interface Application : _Application
    {
    }
}

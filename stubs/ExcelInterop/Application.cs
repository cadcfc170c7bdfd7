// Stand-in for the spreadsheet program's COM interface Application (Microsoft.Office.Interop.Excel), which
// ApplicationClass implements (new Application() makes an ApplicationClass, as the program's coclass).
namespace Microsoft.Office.Interop.Excel
{
    [System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("000208D5-0000-0000-C000-000000000046")]
    [System.Runtime.InteropServices.CoClass(typeof(ApplicationClass))]
    public interface Application : _Application
    {
    }
}

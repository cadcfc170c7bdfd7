// Stand-in for the spreadsheet program's COM interface _Application (Microsoft.Office.Interop.Excel): the members
// the parts call.
namespace Microsoft.Office.Interop.Excel
{
    public interface _Application
    {
        bool Visible { get; set; }
        Workbooks Workbooks { get; }
        Workbook ActiveWorkbook { get; }
        dynamic Parent { get; }
        bool DisplayAlerts { get; set; }
        Application Application { get; }
        int Hwnd { get; }
        void Quit();
    }
}

// Stand-in for the spreadsheet program's COM interface _Workbook (Microsoft.Office.Interop.Excel).
namespace Microsoft.Office.Interop.Excel
{
    public interface _Workbook
    {
        Sheets Sheets { get; }
        Sheets Worksheets { get; }
        string FullName { get; }
        void Save();
    }
}

// Stand-in for the spreadsheet program's COM interface _Workbook (Microsoft.Office.Interop.Excel).
namespace Microsoft.Office.Interop.Excel
{
    /// <summary>
    /// Declares only six members, far fewer than Excel's _Workbook.
    /// </summary>
    public interface _Workbook
    {
        Sheets Sheets { get; }
        Sheets Worksheets { get; }
        string FullName { get; }
        void Save();
        object ActiveSheet { get; }
        void SaveAs(object Filename, object FileFormat, object Password, object WriteResPassword, object ReadOnlyRecommended,
            object CreateBackup, XlSaveAsAccessMode AccessMode, object ConflictResolution, object AddToMru,
            object TextCodepage, object TextVisualLayout, object Local);
    }
}

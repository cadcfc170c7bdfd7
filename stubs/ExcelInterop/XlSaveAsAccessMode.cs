// Stand-in for the spreadsheet program's enumeration Microsoft.Office.Interop.Excel.XlSaveAsAccessMode: the save-as access mode, the values the parts use.
namespace Microsoft.Office.Interop.Excel
{
    public enum XlSaveAsAccessMode
    {
        xlNoChange = 1
    }
}

// Stand-in for the spreadsheet program's enumeration Microsoft.Office.Interop.Excel.XlFileFormat: the save format, the values the parts use.
namespace Microsoft.Office.Interop.Excel
{
    public enum XlFileFormat
    {
        xlOpenXMLWorkbook = 51
    }
}

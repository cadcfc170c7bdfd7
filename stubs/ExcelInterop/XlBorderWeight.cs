// Stand-in for the spreadsheet program's enumeration Microsoft.Office.Interop.Excel.XlBorderWeight: border weights, the values the parts use.
namespace Microsoft.Office.Interop.Excel
{
    public enum XlBorderWeight
    {
        xlHairline = 1, xlThin = 2, xlMedium = -4138, xlThick = 4
    }
}

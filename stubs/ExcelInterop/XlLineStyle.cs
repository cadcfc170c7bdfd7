// Stand-in for the spreadsheet program's enum XlLineStyle (Microsoft.Office.Interop.Excel): border line styles.
namespace Microsoft.Office.Interop.Excel
{
    public enum XlLineStyle
    {
        xlLineStyleNone,
        xlContinuous,
        xlDash,
        xlDot,
        xlDouble
    }
}

// Stand-in for the spreadsheet program's parameterized worksheet property Range (Microsoft.Office.Interop.Excel
// _Worksheet.Range[Cell1, Cell2]), which C# reaches as an indexer: the cell or block the A1 references name.
namespace Microsoft.Office.Interop.Excel
{
    public class SheetRange
    {
        private readonly Worksheet sheet;

        internal SheetRange(Worksheet sheet)
        {
            this.sheet = sheet;
        }

        public Range this[object Cell1, object Cell2 = null]
        {
            get { return sheet.get_Range(Cell1, Cell2); }
        }
    }
}

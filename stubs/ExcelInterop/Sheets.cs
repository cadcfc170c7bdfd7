// Stand-in for the spreadsheet program's sheet collection (Microsoft.Office.Interop.Excel.Sheets): 1-based, in
// the workbook's order.
namespace Microsoft.Office.Interop.Excel
{
    public class Sheets
    {
        private readonly Workbook workbook;

        internal Sheets(Workbook workbook)
        {
            this.workbook = workbook;
        }

        public int Count { get { return workbook.Book.NumberOfSheets; } }

        public object this[object Index]
        {
            get
            {
                if (Index is string name)
                {
                    int found = workbook.Book.GetSheetIndex(name);
                    if (found < 0) throw new System.ArgumentException("No sheet named " + name);
                    return new Worksheet(workbook, workbook.Book.GetSheetAt(found));
                }
                int index = System.Convert.ToInt32(Index);
                if (index < 1 || index > Count) throw new System.ArgumentOutOfRangeException(nameof(Index));
                return new Worksheet(workbook, workbook.Book.GetSheetAt(index - 1));
            }
        }
    }
}

// Stand-in for the spreadsheet program's sheet collection (Microsoft.Office.Interop.Excel.Sheets): 1-based, in
// the workbook's order; Add puts a new empty sheet before or after a sheet.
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

        [System.Runtime.CompilerServices.IndexerName("_Default")]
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

        public object get_Item(object Index)
        {
            return this[Index];
        }

        /// <summary>
        /// Count and Type are ignored, so exactly one sheet is added, and with neither Before nor
        /// After it goes last; the program adds Count sheets and, by default, inserts them before
        /// the active sheet.
        /// </summary>
        public object Add(object Before, object After, object Count = null, object Type = null)
        {
            string name = "Sheet" + (workbook.Book.NumberOfSheets + 1);
            for (int n = workbook.Book.NumberOfSheets + 1; workbook.Book.GetSheetIndex(name) >= 0; n++) name = "Sheet" + n;
            NPOI.SS.UserModel.ISheet sheet = workbook.Book.CreateSheet(name);
            int position;
            if (Before is Worksheet before) position = workbook.Book.GetSheetIndex(before.Sheet);
            else if (After is Worksheet after) position = workbook.Book.GetSheetIndex(after.Sheet) + 1;
            else position = workbook.Book.NumberOfSheets - 1;
            workbook.Book.SetSheetOrder(name, position);
            workbook.Write();
            return new Worksheet(workbook, sheet);
        }
    }
}

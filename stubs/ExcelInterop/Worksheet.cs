// Stand-in for the spreadsheet program's worksheet (Microsoft.Office.Interop.Excel.Worksheet) on an NPOI sheet.
using NPOI.SS.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public class Worksheet : _Worksheet
    {
        internal readonly Workbook Workbook;
        internal readonly ISheet Sheet;

        internal Worksheet(Workbook workbook, ISheet sheet)
        {
            Workbook = workbook;
            Sheet = sheet;
        }

        private int Index { get { return Workbook.Book.GetSheetIndex(Sheet); } }

        public string Name
        {
            get { return Sheet.SheetName; }
            set
            {
                Workbook.Book.SetSheetName(Index, value);
                Workbook.Write();
            }
        }

        public Range Cells { get { return new Range(this, 1, 1); } }

        /// <summary>The cell an A1 reference names, or the block between two references.</summary>
        public Range get_Range(object Cell1, object Cell2)
        {
            NPOI.SS.Util.CellReference first = new NPOI.SS.Util.CellReference(System.Convert.ToString(Cell1));
            Range range = new Range(this, first.Row + 1, first.Col + 1);
            if (Cell2 is string)
            {
                NPOI.SS.Util.CellReference last = new NPOI.SS.Util.CellReference((string)Cell2);
                range = new Range(this, first.Row + 1, first.Col + 1, last.Row + 1, last.Col + 1);
            }
            return range;
        }

        public void Activate()
        {
            Workbook.Book.SetActiveSheet(Index);
            Workbook.Book.SetSelectedTab(Index);
        }

        /// <summary>Copies the sheet before the sheet Before, or else after the sheet After (named as the program
        /// names a copy: "Name (2)").</summary>
        public void Copy(object Before, object After)
        {
            ISheet copy = Workbook.Book.CloneSheet(Index);
            int position;
            if (Before is Worksheet before) position = before.Index;
            else if (After is Worksheet after) position = after.Index + 1;
            else position = Workbook.Book.NumberOfSheets - 1;
            Workbook.Book.SetSheetOrder(copy.SheetName, position);
            Workbook.Book.SetSheetName(Workbook.Book.GetSheetIndex(copy), Sheet.SheetName + " (2)");
            Workbook.Write();
        }

        /// <summary>The block from A1 to the last cell holding a row (at least A1).</summary>
        public Range UsedRange
        {
            get
            {
                int rows = Sheet.PhysicalNumberOfRows == 0 ? 1 : Sheet.LastRowNum + 1, columns = 1;
                for (int r = 0; r < rows; r++)
                {
                    IRow row = Sheet.GetRow(r);
                    if (row != null) columns = System.Math.Max(columns, (int)row.LastCellNum);
                }
                return new Range(this, 1, 1, rows, columns);
            }
        }

        /// <summary>The sheet's cells, indexed by A1 references (Range["A1", "C3"]).</summary>
        public SheetRange Range { get { return new SheetRange(this); } }

        public PageSetup PageSetup { get { return new PageSetup(this); } }

        /// <summary>Removes the sheet from its workbook.</summary>
        public void Delete()
        {
            Workbook.Book.RemoveSheetAt(Index);
            Workbook.Write();
        }
    }
}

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
    }
}

// Stand-in for the spreadsheet program's page setup (Microsoft.Office.Interop.Excel.PageSetup): the sheet's print
// area as the workbook names it ("" when none is set).
namespace Microsoft.Office.Interop.Excel
{
    public class PageSetup
    {
        private readonly Worksheet sheet;

        internal PageSetup(Worksheet sheet)
        {
            this.sheet = sheet;
        }

        public string PrintArea
        {
            get
            {
                NPOI.SS.UserModel.IWorkbook book = sheet.Workbook.Book;
                string area = book.GetPrintArea(book.GetSheetIndex(sheet.Sheet));
                return area == null ? "" : area.Substring(area.IndexOf('!') + 1);
            }
        }
    }
}

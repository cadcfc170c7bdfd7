// Stand-in for the spreadsheet program's workbook (Microsoft.Office.Interop.Excel.Workbook): an .xls file held
// as an NPOI HSSF workbook; every change is written back to the file (the program would show it to be saved).
using System.IO;
using NPOI.HSSF.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public class Workbook : _Workbook
    {
        internal readonly HSSFWorkbook Book;
        private readonly Sheets sheets;

        internal Workbook(string path)
        {
            FullName = path;
            using (FileStream stream = new FileStream(path, FileMode.Open, FileAccess.Read))
            {
                Book = new HSSFWorkbook(stream);
            }
            sheets = new Sheets(this);
        }

        public string FullName { get; private set; }

        public Sheets Sheets { get { return sheets; } }

        internal void Write()
        {
            using (FileStream stream = new FileStream(FullName, FileMode.Create, FileAccess.Write))
            {
                Book.Write(stream);
            }
        }
    }
}

// Stand-in for the spreadsheet program's workbook (Microsoft.Office.Interop.Excel.Workbook): an .xls or .xlsx file held
// as an NPOI workbook; every change is written back to the file (the program would show it to be saved),
// unless it was opened read-only (then Save is refused as the program refuses it).
using System.IO;
using NPOI.SS.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public class Workbook : _Workbook
    {
        internal readonly IWorkbook Book;
        private readonly Sheets sheets;
        private readonly bool readOnly;

        internal Workbook(string path, bool read_only)
        {
            FullName = path;
            readOnly = read_only;
            using (FileStream stream = new FileStream(path, FileMode.Open, FileAccess.Read))
            {
                Book = WorkbookFactory.Create(stream);
            }
            sheets = new Sheets(this);
        }

        public string FullName { get; private set; }

        public Sheets Sheets { get { return sheets; } }

        public Sheets Worksheets { get { return sheets; } }

        public void Save()
        {
            if (readOnly) throw new IOException("The workbook is open read-only: " + FullName);
            Write();
        }

        internal void Write()
        {
            if (readOnly) return;
            using (FileStream stream = new FileStream(FullName, FileMode.Create, FileAccess.Write))
            {
                Book.Write(stream);
            }
        }
    }
}

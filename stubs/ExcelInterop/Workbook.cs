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
        private bool readOnly;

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

        /// <summary>A new workbook (the .xlsx kind) of one empty sheet, in no file.</summary>
        internal Workbook()
        {
            Book = new NPOI.XSSF.UserModel.XSSFWorkbook();
            Book.CreateSheet("Sheet1");
            sheets = new Sheets(this);
        }

        public string FullName { get; private set; }

        public object ActiveSheet { get { return new Worksheet(this, Book.GetSheetAt(Book.ActiveSheetIndex)); } }

        /// <summary>The workbook's cell styles: its default ("Normal") style with the default font.</summary>
        public System.Collections.Generic.IEnumerable<Style> Styles
        {
            get
            {
                IFont font = Book.GetFontAt(0);
                yield return new Style("Normal", new Font(font.FontName, font.FontHeightInPoints));
            }
        }

        /// <summary>Writes the workbook to the path, which it is from then on (the .xlsx format only for a workbook
        /// of that kind: the stand-in converts no .xls).</summary>
        public void SaveAs(object Filename, object FileFormat, object Password, object WriteResPassword, object ReadOnlyRecommended,
            object CreateBackup, XlSaveAsAccessMode AccessMode, object ConflictResolution, object AddToMru,
            object TextCodepage, object TextVisualLayout, object Local)
        {
            if (FileFormat is XlFileFormat && !(Book is NPOI.XSSF.UserModel.XSSFWorkbook))
                throw new System.NotSupportedException("The stand-in converts no workbook to another format");
            FullName = System.Convert.ToString(Filename);
            readOnly = false;
            Write();
        }

        /// <summary>Closes the workbook (its changes are already in its file).</summary>
        public void Close(object SaveChanges, object Filename, object RouteWorkbook)
        {
        }

        public Sheets Sheets { get { return sheets; } }

        public Sheets Worksheets { get { return sheets; } }

        public void Save()
        {
            if (readOnly) throw new IOException("The workbook is open read-only: " + FullName);
            Write();
        }

        internal void Write()
        {
            if (readOnly || FullName == null) return;
            using (FileStream stream = new FileStream(FullName, FileMode.Create, FileAccess.Write))
            {
                Book.Write(stream);
            }
        }
    }
}

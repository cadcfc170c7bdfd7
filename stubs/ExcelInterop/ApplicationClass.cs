// Stand-in for the spreadsheet program's COM class (Microsoft.Office.Interop.Excel.ApplicationClass): no program
// starts (no window: Hwnd is 0); its workbooks are the .xls files opened through NPOI, each change written back to the
// file; the active workbook is the one opened last.
namespace Microsoft.Office.Interop.Excel
{
    public class ApplicationClass : Application
    {
        private readonly Workbooks workbooks = new Workbooks();

        public bool Visible { get; set; }

        public Workbooks Workbooks { get { return workbooks; } }

        public Workbook ActiveWorkbook { get { return workbooks.Active; } }

        public dynamic Parent { get { return this; } }
        public bool DisplayAlerts { get; set; } = true;
        public Application Application { get { return this; } }

        public int Hwnd { get { return 0; } }

        public void Quit()
        {
            workbooks.Close();
        }
    }
}

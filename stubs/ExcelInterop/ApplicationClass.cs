// Stand-in for the spreadsheet program's COM class (Microsoft.Office.Interop.Excel.ApplicationClass): no program
// starts; its workbooks are the .xls files opened through NPOI, each change written back to the file.
namespace Microsoft.Office.Interop.Excel
{
    public class ApplicationClass : _Application
    {
        private readonly Workbooks workbooks = new Workbooks();

        public bool Visible { get; set; }

        public Workbooks Workbooks { get { return workbooks; } }
    }
}

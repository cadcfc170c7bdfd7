// Stand-in for the spreadsheet program's font (Microsoft.Office.Interop.Excel.Font): name and size in points.
namespace Microsoft.Office.Interop.Excel
{
    public class Font
    {
        internal Font(string name, double size)
        {
            Name = name;
            Size = size;
        }

        public object Name { get; private set; }
        public object Size { get; private set; }
    }
}

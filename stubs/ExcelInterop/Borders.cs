// Stand-in for the spreadsheet program's Borders (Microsoft.Office.Interop.Excel): a range's border edges by index.
namespace Microsoft.Office.Interop.Excel
{
    public class Borders
    {
        private readonly Range range;

        internal Borders(Range range)
        {
            this.range = range;
        }

        public Border this[XlBordersIndex Index] { get { return new Border(range, Index); } }
    }
}

// Stand-in for the spreadsheet program's named cell style (Microsoft.Office.Interop.Excel.Style): the workbook's
// default ("Normal") style and its font.
namespace Microsoft.Office.Interop.Excel
{
    public class Style
    {
        internal Style(string name, Font font)
        {
            Name = name;
            Font = font;
        }

        public string Name { get; private set; }
        public Font Font { get; private set; }
    }
}

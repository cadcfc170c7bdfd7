// Stand-in for the spreadsheet program's workbook collection (Microsoft.Office.Interop.Excel.Workbooks).
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Excel
{
    public class Workbooks
    {
        private readonly List<Workbook> open = new List<Workbook>();

        public int Count { get { return open.Count; } }

        /// <summary>Opens the .xls workbook at the path (the other arguments are the program's options).</summary>
        public Workbook Open(string Filename, object UpdateLinks, object ReadOnly, object Format, object Password,
            object WriteResPassword, object IgnoreReadOnlyRecommended, object Origin, object Delimiter, object Editable,
            object Notify, object Converter, object AddToMru, object Local, object CorruptLoad)
        {
            Workbook book = new Workbook(Filename);
            open.Add(book);
            return book;
        }
    }
}

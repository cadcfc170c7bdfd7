// Stand-in for the spreadsheet program's workbook collection (Microsoft.Office.Interop.Excel.Workbooks).
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Excel
{
    public class Workbooks
    {
        private readonly List<Workbook> open = new List<Workbook>();

        public int Count { get { return open.Count; } }

        internal Workbook Active { get { return open.Count == 0 ? null : open[open.Count - 1]; } }

        /// <summary>Opens the .xls workbook at the path (ReadOnly true keeps the file unchanged; the other arguments
        /// are the program's options).</summary>
        public Workbook Open(string Filename, object UpdateLinks, object ReadOnly, object Format, object Password,
            object WriteResPassword, object IgnoreReadOnlyRecommended, object Origin, object Delimiter, object Editable,
            object Notify, object Converter = null, object AddToMru = null, object Local = null, object CorruptLoad = null)
        {
            Workbook book = new Workbook(Filename, ReadOnly is bool && (bool)ReadOnly);
            open.Add(book);
            return book;
        }

        /// <summary>Closes every open workbook (their changes are already in their files).</summary>
        public void Close()
        {
            open.Clear();
        }

        /// <summary>A new workbook of one empty sheet, in no file until SaveAs.</summary>
        public Workbook Add(object Template)
        {
            Workbook book = new Workbook();
            open.Add(book);
            return book;
        }
    }
}

// Stand-in for the spreadsheet program's cell range (Microsoft.Office.Interop.Excel.Range): a cell of a sheet;
// indexing gives the cell that many rows and columns on (Cells[row, column] from A1); setting a value writes a
// number, a formula (text starting with "=") or text, as the program enters typed text.
using System.Globalization;
using NPOI.SS.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public class Range
    {
        private readonly Worksheet sheet;
        public int Row { get; private set; }
        public int Column { get; private set; }

        internal Range(Worksheet sheet, int row, int column)
        {
            this.sheet = sheet;
            Row = row;
            Column = column;
        }

        public object this[object RowIndex, object ColumnIndex]
        {
            get { return new Range(sheet, Row + System.Convert.ToInt32(RowIndex) - 1, Column + System.Convert.ToInt32(ColumnIndex) - 1); }
            set { new Range(sheet, Row + System.Convert.ToInt32(RowIndex) - 1, Column + System.Convert.ToInt32(ColumnIndex) - 1).Value2 = value; }
        }

        private ICell Cell(bool create)
        {
            IRow row = sheet.Sheet.GetRow(Row - 1) ?? (create ? sheet.Sheet.CreateRow(Row - 1) : null);
            if (row == null) return null;
            return row.GetCell(Column - 1) ?? (create ? row.CreateCell(Column - 1) : null);
        }

        public object Value2
        {
            get
            {
                ICell cell = Cell(false);
                if (cell == null) return null;
                switch (cell.CellType)
                {
                    case CellType.Numeric: return cell.NumericCellValue;
                    case CellType.Boolean: return cell.BooleanCellValue;
                    case CellType.Formula: return "=" + cell.CellFormula;
                    case CellType.Blank: return null;
                    default: return cell.StringCellValue;
                }
            }
            set
            {
                ICell cell = Cell(true);
                string text = value == null ? "" : System.Convert.ToString(value, CultureInfo.InvariantCulture);
                double number;
                if (value == null || text == "") cell.SetCellType(CellType.Blank);
                else if (text.StartsWith("=")) cell.SetCellFormula(text.Substring(1));
                else if (value is double || value is int
                    || double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number))
                    cell.SetCellValue(System.Convert.ToDouble(text, CultureInfo.InvariantCulture));
                else cell.SetCellValue(text);
                sheet.Workbook.Write();
            }
        }

        public object Value
        {
            get { return Value2; }
            set { Value2 = value; }
        }

        public object Formula
        {
            get { return Value2; }
            set { Value2 = value; }
        }
    }
}

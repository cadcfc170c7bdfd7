// Stand-in for the spreadsheet program's cell range (Microsoft.Office.Interop.Excel.Range): a cell or block of a
// sheet; indexing gives the cell that many rows and columns on (Cells[row, column] from A1); setting a value writes a
// number, a formula (text starting with "=") or text, as the program enters typed text. Borders set cell edges,
// Copy copies the block's values and formulas to a destination, and EntireRow/EntireColumn.Delete remove the rows or
// columns, shifting the rest up or left.
using System.Globalization;
using NPOI.SS.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public class Range
    {
        private readonly Worksheet sheet;
        private readonly bool entireRow;
        private readonly bool entireColumn;
        public int Row { get; private set; }
        public int Column { get; private set; }
        private readonly int lastRow;
        private readonly int lastColumn;

        internal Range(Worksheet sheet, int row, int column) : this(sheet, row, column, row, column)
        {
        }

        internal Range(Worksheet sheet, int row, int column, int last_row, int last_column, bool entire_row = false, bool entire_column = false)
        {
            this.sheet = sheet;
            Row = row;
            Column = column;
            lastRow = last_row;
            lastColumn = last_column;
            entireRow = entire_row;
            entireColumn = entire_column;
        }

        public object this[object RowIndex, object ColumnIndex]
        {
            get { return new Range(sheet, Row + System.Convert.ToInt32(RowIndex) - 1, Column + System.Convert.ToInt32(ColumnIndex) - 1); }
            set { new Range(sheet, Row + System.Convert.ToInt32(RowIndex) - 1, Column + System.Convert.ToInt32(ColumnIndex) - 1).Value2 = value; }
        }

        public Borders Borders { get { return new Borders(this); } }

        public Range EntireRow { get { return new Range(sheet, Row, 1, lastRow, 256, true, false); } }

        public Range EntireColumn { get { return new Range(sheet, 1, Column, 65536, lastColumn, false, true); } }

        private ICell Cell(int row, int column, bool create)
        {
            IRow sheetRow = sheet.Sheet.GetRow(row - 1) ?? (create ? sheet.Sheet.CreateRow(row - 1) : null);
            if (sheetRow == null) return null;
            return sheetRow.GetCell(column - 1) ?? (create ? sheetRow.CreateCell(column - 1) : null);
        }

        private static object ValueOf(ICell cell)
        {
            if (cell == null) return null;
            switch (cell.CellType)
            {
                case CellType.Numeric: return cell.NumericCellValue;
                case CellType.Boolean: return cell.BooleanCellValue;
                // A formula cell gives its formula text with a leading "=" here; the spreadsheet
                // program's Value2 gives the formula's calculated result instead.
                case CellType.Formula: return "=" + cell.CellFormula;
                case CellType.Blank: return null;
                default: return cell.StringCellValue;
            }
        }

        private static void Enter(ICell cell, object value)
        {
            string text = value == null ? "" : System.Convert.ToString(value, CultureInfo.InvariantCulture);
            double number;
            if (value == null || text == "") cell.SetCellType(CellType.Blank);
            else if (text.StartsWith("=")) cell.SetCellFormula(text.Substring(1));
            else if (value is double || value is int
                || double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number))
                cell.SetCellValue(System.Convert.ToDouble(text, CultureInfo.InvariantCulture));
            else cell.SetCellValue(text);
        }

        /// <summary>The first cell's value (setting it sets every cell of the range).</summary>
        public object Value2
        {
            // Reads only the first cell even for a block, unlike the program, which returns a
            // two-dimensional array of the block's values.
            get { return ValueOf(Cell(Row, Column, false)); }
            set
            {
                for (int r = Row; r <= lastRow; r++)
                    for (int c = Column; c <= lastColumn; c++) Enter(Cell(r, c, true), value);
                // Every value, border, format, copy or delete saves the whole workbook file at
                // once in this stub; the program changes only the open workbook until it is saved.
                sheet.Workbook.Write();
            }
        }

        /// <summary>
        /// Value and Value2 are the same here; in the program, Value gives dates and currency as
        /// date and decimal types, which Value2 gives as plain numbers.
        /// </summary>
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

        internal void SetBorder(XlBordersIndex edge, BorderStyle style)
        {
            for (int r = Row; r <= lastRow; r++)
                for (int c = Column; c <= lastColumn; c++)
                {
                    ICell cell = Cell(r, c, true);
                    ICellStyle cellStyle = sheet.Workbook.Book.CreateCellStyle();
                    cellStyle.CloneStyleFrom(cell.CellStyle);
                    switch (edge)
                    {
                        case XlBordersIndex.xlEdgeLeft: cellStyle.BorderLeft = style; break;
                        case XlBordersIndex.xlEdgeTop: cellStyle.BorderTop = style; break;
                        case XlBordersIndex.xlEdgeBottom: cellStyle.BorderBottom = style; break;
                        default: cellStyle.BorderRight = style; break;
                    }
                    cell.CellStyle = cellStyle;
                }
            sheet.Workbook.Write();
        }

        /// <summary>Copies the block's values and formulas to the destination range's first cell on.</summary>
        public object Copy(object Destination)
        {
            // Destination must be a Range here; the program copies to the clipboard when it is
            // omitted. Formula text is copied unchanged, without the program's shifting of
            // relative references.
            Range target = (Range)Destination;
            for (int r = Row; r <= lastRow; r++)
                for (int c = Column; c <= lastColumn; c++)
                {
                    ICell source = Cell(r, c, false);
                    ICell copy = target.Cell(target.Row + r - Row, target.Column + c - Column, true);
                    Enter(copy, ValueOf(source));
                    if (source != null) copy.CellStyle = source.CellStyle;
                }
            target.sheet.Workbook.Write();
            return true;
        }

        /// <summary>Deletes the whole rows (EntireRow) or columns (EntireColumn), moving the rest up or left.</summary>
        public object Delete(object Shift)
        {
            ISheet npoi = sheet.Sheet;
            if (entireRow)
            {
                int count = lastRow - Row + 1;
                for (int r = Row; r <= lastRow; r++)
                {
                    IRow old = npoi.GetRow(r - 1);
                    if (old != null) npoi.RemoveRow(old);
                }
                if (lastRow <= npoi.LastRowNum) npoi.ShiftRows(lastRow, npoi.LastRowNum, -count);
            }
            else if (entireColumn)
            {
                // Only values and styles move, cell by cell; column widths and merged regions stay
                // in place and formula references are not adjusted, as the program would do.
                int count = lastColumn - Column + 1;
                for (int r = npoi.FirstRowNum; r <= npoi.LastRowNum; r++)
                {
                    IRow row = npoi.GetRow(r);
                    if (row == null) continue;
                    int last = row.LastCellNum;
                    for (int c = Column - 1; c < last; c++)
                    {
                        ICell from = row.GetCell(c + count);
                        ICell to = row.GetCell(c) ?? row.CreateCell(c);
                        Enter(to, ValueOf(from));
                        if (from != null) to.CellStyle = from.CellStyle;
                    }
                    for (int c = System.Math.Max(Column - 1, last - count); c < last; c++)
                    {
                        ICell extra = row.GetCell(c);
                        if (extra != null) row.RemoveCell(extra);
                    }
                }
            }
            else
            {
                // Any other range is only emptied in place and Shift is ignored, whereas the
                // program removes the cells and shifts their neighbours up or left.
                for (int r = Row; r <= lastRow; r++)
                    for (int c = Column; c <= lastColumn; c++)
                    {
                        ICell cell = Cell(r, c, false);
                        if (cell != null) cell.SetCellType(CellType.Blank);
                    }
            }
            sheet.Workbook.Write();
            return true;
        }

        private int countKind;

        /// <summary>The range's rows (their Count is the number of rows).</summary>
        public Range Rows { get { return new Range(sheet, Row, Column, lastRow, lastColumn) { countKind = 1 }; } }

        /// <summary>The range's columns (their Count is the number of columns).</summary>
        public Range Columns { get { return new Range(sheet, Row, Column, lastRow, lastColumn) { countKind = 2 }; } }

        public int Count
        {
            get
            {
                int rows = lastRow - Row + 1, columns = lastColumn - Column + 1;
                return countKind == 1 ? rows : countKind == 2 ? columns : rows * columns;
            }
        }

        /// <summary>The number format of the range's cells (setting it gives each cell that format).</summary>
        public object NumberFormat
        {
            get { ICell cell = Cell(Row, Column, false); return cell == null ? "General" : cell.CellStyle.GetDataFormatString(); }
            set
            {
                short format = sheet.Workbook.Book.CreateDataFormat().GetFormat(System.Convert.ToString(value));
                for (int r = Row; r <= lastRow; r++)
                    for (int c = Column; c <= lastColumn; c++)
                    {
                        ICell cell = Cell(r, c, true);
                        ICellStyle style = sheet.Workbook.Book.CreateCellStyle();
                        style.CloneStyleFrom(cell.CellStyle);
                        style.DataFormat = format;
                        cell.CellStyle = style;
                    }
                sheet.Workbook.Write();
            }
        }

        /// <summary>The first column's width in characters of the default font.</summary>
        public object ColumnWidth { get { return sheet.Sheet.GetColumnWidth(Column - 1) / 256.0; } }

        /// <summary>The range's width in points (the columns' widths at 7 pixels a character, 0.75 point a pixel).</summary>
        public object Width
        {
            get
            {
                double width = 0;
                for (int c = Column; c <= lastColumn; c++) width += sheet.Sheet.GetColumnWidth(c - 1) / 256.0 * 7 * 0.75;
                return width;
            }
        }

        /// <summary>The merged block holding the range's first cell (the cell itself when it is in none).</summary>
        public Range MergeArea
        {
            get
            {
                for (int i = 0; i < sheet.Sheet.NumMergedRegions; i++)
                {
                    NPOI.SS.Util.CellRangeAddress region = sheet.Sheet.GetMergedRegion(i);
                    if (region.IsInRange(Row - 1, Column - 1))
                        return new Range(sheet, region.FirstRow + 1, region.FirstColumn + 1, region.LastRow + 1, region.LastColumn + 1);
                }
                return new Range(sheet, Row, Column);
            }
        }
    }
}

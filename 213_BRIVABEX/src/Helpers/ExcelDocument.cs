using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Office.Interop.Excel;
using System.Diagnostics;

namespace BRIVABEX.Helpers
{
    /// <summary>
    /// This class represents an Excel 15 workbook.
    /// This class stores a reference to the Excel application as well as the current workbook.
    /// </summary>
    public class ExcelDocument
    {
        private Microsoft.Office.Interop.Excel.Application excelApp;
        private Workbook Workbook;
        /// <summary>
        /// Cached 0-based copy of the workbook's 1-based sheet collection, so entry i is sheet i+1.
        /// It must be rebuilt whenever sheets are added or reordered, or later index lookups point
        /// at the wrong sheet.
        /// </summary>
        List<_Worksheet> Worksheets = new List<_Worksheet>();

        [DllImport("user32.dll", SetLastError = true)]
        static extern UInt32 GetWindowThreadProcessId(IntPtr hWnd, out UInt32 lpdwProcessId);

        /// <summary>
        /// Contructor.
        /// </summary>
        public ExcelDocument()
        {
        }

        /// <summary>
        /// Creates a new instance of Excel and opens the excel workbook at the given file path
        /// </summary>
        public void Load(string filePath, bool readOnly, bool visible)
        {
            // Every Load starts a separate Excel instance, which Exit must shut down.
            excelApp = new ApplicationClass();
            Workbook = excelApp.Workbooks.Open(
                        filePath,
                        Type.Missing,
                        readOnly,
                        Type.Missing,
                        Type.Missing,
                        Type.Missing,
                        (Object)true, // Ignore the read only recommended flag when opening the workbook.
                        Type.Missing,
                        Type.Missing,
                        (Object)false, // Do not add to most recently used list
                        (Object)false, // Do not save a converted backup...
                        Type.Missing,
                        Type.Missing,
                        Type.Missing,
                        Type.Missing
                        );

            // Visibility is applied only after the workbook has opened.
            excelApp.Visible = visible;
            RefreshSheets();

        }

        private void RefreshSheets()
        {
            Worksheets.Clear();
            for (int i = 1; i <= Workbook.Worksheets.Count; i++)
            {
                _Worksheet worksheet = Workbook.Worksheets.get_Item(i) as _Worksheet;
                Worksheets.Add(worksheet);
            }
        }

        public void SetCellBorder(int row, int col, XlBordersIndex borderIndex, XlLineStyle borderLineStyle, int sheetIndex)
        {
            Range target = GetRange(row, col, sheetIndex);

            target.Borders[borderIndex].LineStyle = borderLineStyle;           

            return;
        }

        /// <summary>
        /// Copies cells from a source to a destination, not necessarily within the same sheet
        /// </summary>
        public void CopyCells(
            int colStartSrc, int rowStartSrc,
            int colEndSrc, int rowEndSrc,
            int sheetIndexSrc,
            int colStartDst, int rowStartDst,
            int colEndDst, int rowEndDst,
            int sheetIndexDst
            )
        {
            Range source = GetRange(rowStartSrc, colStartSrc, rowEndSrc, colEndSrc, sheetIndexSrc);
            Range destination = GetRange(rowStartDst, colStartDst, rowEndDst, colEndDst, sheetIndexDst);

            source.Copy(destination);
        }

        /// <summary>
        /// Indices are 1-based. A new index of 1 or less puts the copy before the first sheet. Any
        /// other index puts it after sheet sheetNewIndex-1, so the copy ends up at sheetNewIndex.
        /// </summary>
        public void CopyWorksheet(int sheetIndexSource, int sheetNewIndex, string newSheetName)
        {
            _Worksheet sourceWorksheet = Worksheets[sheetIndexSource - 1];

            if (sheetNewIndex <= 1)
            {
                sourceWorksheet.Copy(Worksheets[0], Type.Missing);
            }
            else
            {
                sourceWorksheet.Copy(Type.Missing, Worksheets[sheetNewIndex - 2]);
            }

            // Refreshing before the rename is required, because the copy isn't in the cached list
            // until then.
            RefreshSheets();

            Worksheets[sheetNewIndex - 1].Name = newSheetName;
        }

        /// <summary>
        /// Inserts a new worksheet at the sheetIndex'th position, and gives it the sheetName name.
        /// </summary>
        public void CreateWorksheet(int sheetIndex, string sheetName)
        {
            Sheets sheets = Workbook.Sheets;

            _Worksheet worksheet = null;

            if (sheetIndex <= 1)
            {
                worksheet = (_Worksheet)sheets.Add(sheets[1], Type.Missing, Type.Missing, Type.Missing);
            }
            else
            {
                worksheet = (_Worksheet)sheets.Add(Type.Missing, sheets[sheetIndex - 1], Type.Missing, Type.Missing);
            }

            worksheet.Name = sheetName;

            RefreshSheets();
     
            
        }

        /// <summary>
        /// Returns the 1-based index of the sheet with this exact, case-sensitive name, or -1 if no
        /// sheet has it.
        /// </summary>
        public int GetWorksheetIndex(string sheetName)
        {
            for (int i = 0; i < Worksheets.Count; i++)
            {
                if (Worksheets[i].Name == sheetName)
                {
                    return i + 1;
                }
            }

            return -1;
        }

        /// <summary>
        /// Gets the name of the sheetIndex'th sheet.
        /// </summary>
        public string GetWorksheetName(int sheetIndex)
        {
            return Worksheets[sheetIndex - 1].Name;
        }

        /// <summary>
        /// Returns number of worksheets in the workbook.
        /// </summary>
        /// <returns></returns>
        public int GetWorksheetCount()
        {
            return Worksheets.Count;
        }

        /// <summary>
        /// Deletes the 'col'th column.
        /// </summary>
        public void DeleteColumn(int col, int sheetIndex)
        {
            Microsoft.Office.Interop.Excel.Range range = GetRange(1, col, sheetIndex);
            range.EntireColumn.Delete(Type.Missing); // Delete the column
            System.Runtime.InteropServices.Marshal.ReleaseComObject(range); // Releate COM
        }

        /// <summary>
        /// Every column/sheet pair is turned into a range before any deletion runs, and each range
        /// is released after its column is deleted.
        /// </summary>
        public void DeleteColumns(int[] columns, int[] sheetIndices)
        {
            List<Microsoft.Office.Interop.Excel.Range> ranges = new List<Range>();
            foreach (int column in columns)
            {
                foreach (int sheetIndex in sheetIndices)
                {
                    ranges.Add(GetRange(1, column, sheetIndex));
                }
            }

            foreach (Microsoft.Office.Interop.Excel.Range range in ranges)
            {
                range.EntireColumn.Delete(Type.Missing); // Delete the column
                System.Runtime.InteropServices.Marshal.ReleaseComObject(range); // Releate COM
            }
        }

        public void DeleteRow(int row, int sheetIndex)
        {
            Microsoft.Office.Interop.Excel.Range range = GetRange(row, 1, sheetIndex);
            range.EntireRow.Delete(Type.Missing); // Delete the row
            System.Runtime.InteropServices.Marshal.ReleaseComObject(range); // Releate COM
        }

        /// <summary>
        /// Returns a range containing the contents in the row'th row, col'th column
        /// </summary>
        /// <param name="row">One-based row index</param>
        /// <param name="col">One-based column index</param>
        /// <returns></returns>
        public Microsoft.Office.Interop.Excel.Range GetCell(int row, int col, int sheetIndex)
        {
            return GetRange(row, col, sheetIndex);
        }

        public void SetCellValue(string value, int row, int col)
        {
            SetCellValue(value, row, col, 1);
        }
        /// <summary>
        /// Sets the contents of the cell in the row'th row and col'th column to value
        /// </summary>
        /// <param name="value">Value to set the cell to</param>
        /// <param name="row">One-based row index</param>
        /// <param name="col">One-based column index</param>
        public void SetCellValue(string value, int row, int col, int sheetIndex)
        {
            if ((row < 0) || (col < 0) || (sheetIndex < 0))
            {
                return;
            }
            Microsoft.Office.Interop.Excel.Range range = GetRange(row, col, sheetIndex);
            range.Value2 = value;
        }

        public string GetCellValue(int row, int col)
        {
            return GetCellValue(row, col, 1);
        }

        public string GetCellValue(int row, int col, int sheetIndex)
        {
            Microsoft.Office.Interop.Excel.Range range = GetRange(row, col, sheetIndex);
            string cellValue = Convert.ToString((object)range.Value2);
            return cellValue;
        }

        /// <summary>
        /// Get a range that contains the cells correspondign to the row'th row, col'th column
        /// Does NOT use a zero-based index. The first row and first column are 1.
        /// </summary>
        private Microsoft.Office.Interop.Excel.Range GetRange(int row, int col, int sheetIndex)
        {
            // Builds an A1-style address, so row 5, column 28 gives "AB5".
            string colLetter = GetColumnName(col).ToUpper(); // Convert one based column index => letter
            string cell = colLetter + row.ToString();

            return Worksheets[sheetIndex - 1].get_Range(cell, Type.Missing);
        }

        /// <summary>
        /// Takes start and end corners and returns the rectangle between them.
        /// </summary>
        private Microsoft.Office.Interop.Excel.Range GetRange(int rowStart, int colStart, int rowEnd, int colEnd, int sheetIndex)
        {
            string colStartLetter = GetColumnName(colStart).ToUpper(); // Convert one based column index => letter
            string cellStart = colStartLetter + rowStart.ToString();

            string colEndLetter = GetColumnName(colEnd).ToUpper(); // Convert one based column index => letter
            string cellEnd = colEndLetter + rowEnd.ToString();

            return Worksheets[sheetIndex - 1].get_Range(cellStart, cellEnd);
        }

        /// <summary>
        /// Saves the workbook to disk
        /// </summary>
        public void Save()
        {
            // Saves whichever workbook Excel reports as active, not the stored Workbook field.
            excelApp.ActiveWorkbook.Save();
        }

        /// <summary>
        /// Close the Excel app and cause the loaded file to close as well.
        /// </summary>
        public void Exit()
        {
            if (excelApp == null) return;

            try
            {
                // Find the process id that the excel instance is running under
                IntPtr excel_window_handle = new IntPtr(((_Application)excelApp.Parent).Hwnd);
                excelApp.Workbooks.Close();
                excelApp.Quit();
                // Get Process id
                UInt32 proc_id = 0;
                GetWindowThreadProcessId(excel_window_handle, out proc_id);
                // A zero id means the window no longer exists, so there is no process left to end.
                if (proc_id == 0) return;
                // Close that process
                Process proc = Process.GetProcessById((int)proc_id);
                if (proc == null) return;
                // Asks the process to close first and kills it only if it is still running after
                // that. If GetProcessById throws because the process has already gone, the catch
                // skips the rest of the try block, and the fields are still cleared.
                proc.CloseMainWindow();
                proc.Refresh();
                if (proc.HasExited == false) proc.Kill();
            }
            catch { }            

            excelApp  = null;
            Workbook = null;
            Worksheets.Clear();
        }

        /// <summary>
        /// Returns the excel column name for a given (double) column index.
        /// </summary>
        /// <param name="colNum">One based column index</param>
        /// <returns></returns>
        public static string GetColumnName(double colNum)
        {
            colNum -= 1;
            string colName = "";
            string Alphabets = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";
            double dblMod;
            while (colNum >= 26)
            {
                dblMod = colNum / 26;
                double dblReminder = colNum - Math.Floor(dblMod) * 26;
                colName = Alphabets[(int)dblReminder] + colName;
                colNum = dblMod - 1;
            }
            colName = Alphabets[(int)colNum] + colName;
            return colName;
        }
        /// <summary>
        /// Inverse of GetColumnName for uppercase letters, so "AB" gives 1*26 + 2 = 28. Each letter
        /// counts A=1 to Z=26.
        /// </summary>
        public static int GetColNum(string colName)
        {
            double documentDbl = 0;
            for (int i = colName.Length; i > 0; i--)
            {
                char thisChar = colName[colName.Length - i];
                int thisVal = Convert.ToInt32(thisChar) - Convert.ToInt32('A') + 1;
                documentDbl += thisVal * Math.Pow(26, Convert.ToDouble(i - 1));
            }
            return Convert.ToInt32(documentDbl);
        }
    }
}

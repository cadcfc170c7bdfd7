/*
 * Builds an Excel workbook from a CSV file by way of a layout workbook kept beside it as
 * "<csv>.layout.xlsx". CreateExcelLayoutFile makes that layout only when it is absent, with the
 * CSV headings in row 1 and a placeholder row 2. CreateCsvExcelFile later copies the layout to a
 * temporary file, repeats its first data row's formatting once for each CSV data row, and writes
 * the CSV values in as one block. Excel instances are started through interop and passed to
 * Application.KillExcel in finally blocks. GetRange and GetColumnName turn 1-based column and row
 * numbers into A1-style addresses.
 */
using System;
using System.Collections.Generic;

namespace App.LinkedFiles.ExcelFile
{
    static class ExcelTemplate
    {
        /// <summary>
        /// Returns the path of the filled temporary workbook. The layout file must already exist.
        /// Any exception leaves through the finally block, so no path is returned on failure.
        /// </summary>
        internal static string CreateCsvExcelFile(LinkedFile linkedFile)
        {
            Microsoft.Office.Interop.Excel.Application excel = null;
            Microsoft.Office.Interop.Excel.Application excel1 = null;
            string excelFile = "";

            try
            {
                string csvFilePath = linkedFile.AbsolutePath;
                string layoutFilePath = linkedFile.AbsolutePath + ".layout.xlsx";
                excelFile = Application.GetTempFolderPath() + "Temporary.xlsx";
                if (System.IO.File.Exists(excelFile))
                    System.IO.File.Delete(excelFile);
                // int.Parse throws on a non-numeric value, and this happens after any earlier
                // temporary file has been deleted.
                int tableHeaderRows = int.Parse(linkedFile.TableHeaderRows);
                Application.FileCopy(layoutFilePath, excelFile, true);
                Microsoft.Office.Interop.Excel._Worksheet sheetBase = OpenExcel(csvFilePath, true, out excel);
                Microsoft.Office.Interop.Excel._Worksheet sheetTarget = OpenExcel(excelFile, false, out excel1);
                // The CSV's first row holds headings, so it is not counted: a used range of 11
                // rows gives 10 data rows.
                int rowCount = sheetBase.UsedRange.Rows.Count - 1;
                int columnCount = sheetBase.UsedRange.Columns.Count;
                List<dynamic> lines = new List<dynamic>();
                List<dynamic> lineThicknes = new List<dynamic>();
                Microsoft.Office.Interop.Excel.Range r;
                Microsoft.Office.Interop.Excel.Range r2;

                // Saves each header cell's bottom border style and weight, then clears it. Excel
                // treats that edge as shared with the template row below it. Clearing it first
                // stops the row copy from repeating the header line between every data row. The
                // loop below restores it.
                for (int c = 1; c <= columnCount; c++)
                {
                    Microsoft.Office.Interop.Excel.Range cellHeader = GetRange(sheetTarget, c, c, tableHeaderRows, tableHeaderRows);
                    lines.Add(cellHeader.Borders[Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom].LineStyle);
                    lineThicknes.Add(cellHeader.Borders[Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom].Weight);
                    cellHeader.Borders[Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom].LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone;
                    cellHeader.Borders[Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom].Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin;
                }

                // With tableHeaderRows 2 and rowCount 10, the template is row 3 and the copy fills
                // rows 4 to 12. With one data row or none, there is nothing to copy, so the copy
                // is skipped.
                r = GetRange(sheetTarget, 1, columnCount, tableHeaderRows + 1, tableHeaderRows + 1);
                r2 = GetRange(sheetTarget, 1, columnCount, tableHeaderRows + 2, tableHeaderRows + rowCount);
                if(rowCount > 1)
                    r.Copy(r2);

                for (int c = 1; c <= columnCount; c++)
                {
                    Microsoft.Office.Interop.Excel.Range cellHeader = GetRange(sheetTarget, c, c, tableHeaderRows, tableHeaderRows);
                    // The saved lists are indexed from 0 while c starts at 1.
                    cellHeader.Borders[Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom].LineStyle = lines[c - 1];
                    cellHeader.Borders[Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom].Weight = lineThicknes[c - 1];
                }

                // Copies CSV rows 2 to rowCount+1 in a single Value2 assignment to the rows
                // starting just below the header. With 10 data rows and 2 header rows, this writes
                // target rows 3 to 12.
                if (rowCount > 0)
                {
                    r = GetRange(sheetBase, 1, columnCount, 2, rowCount + 1);
                    r2 = GetRange(sheetTarget, 1, columnCount, tableHeaderRows + 1, tableHeaderRows + rowCount);
                    r2.Value2 = r.Value2;
                }

                // Only the target workbook is saved; the CSV was opened read-only.
                excel1.ActiveWorkbook.Save();
            }
            finally
            {
                Application.KillExcel(ref excel);
                Application.KillExcel(ref excel1);
            }

            return excelFile;
        }

        /// <summary>
        /// Arguments are columns first, then rows. Any exception while building the address or the
        /// range is swallowed, and null is returned instead.
        /// </summary>
        private static Microsoft.Office.Interop.Excel.Range GetRange(Microsoft.Office.Interop.Excel._Worksheet sheet, int startColumnNumber, int endColumnNumber, int startRowNumber, int endRowNumber)
        {
            Microsoft.Office.Interop.Excel.Range range = null;
            try
            {
                string startCell = GetColumnName(startColumnNumber);
                startCell += startRowNumber.ToString();
                string endCell = GetColumnName(endColumnNumber);
                endCell += endRowNumber.ToString();
                range = sheet.Range[startCell, endCell];
            }
            catch{ }
            return range;
        }

        internal static Microsoft.Office.Interop.Excel._Worksheet OpenExcel(string filePath, bool readOnly, out Microsoft.Office.Interop.Excel.Application excelApp)
        {
            // The instance is assigned to the out parameter before the workbook opens, so the
            // caller still holds it for release if Open throws.
            excelApp = new Microsoft.Office.Interop.Excel.Application();

            // The third argument is ReadOnly; the later true and false values set
            // IgnoreReadOnlyRecommended, Editable and Notify.
            Microsoft.Office.Interop.Excel._Workbook excelWorkbook = (Microsoft.Office.Interop.Excel._Workbook)excelApp.Application.Workbooks.Open(filePath, System.Type.Missing,
                readOnly, System.Type.Missing, System.Type.Missing, System.Type.Missing, true, System.Type.Missing,
                System.Type.Missing, false, false, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing);
            // Worksheets is 1-based, so this takes the first sheet.
            Microsoft.Office.Interop.Excel._Worksheet excelWorksheet = excelWorkbook.Worksheets[1] as Microsoft.Office.Interop.Excel._Worksheet;
            return excelWorksheet;

        }

        /// <summary>
        /// An existing layout file is kept as is; the early return still runs the finally block
        /// with excelApp null.
        /// </summary>
        internal static void CreateExcelLayoutFile(string csvFilePath)
        {
            Microsoft.Office.Interop.Excel.Application excelApp = null;
            Microsoft.Office.Interop.Excel._Workbook excelWorkbook = null;
            Microsoft.Office.Interop.Excel._Worksheet excelWorksheet1 = null;
            string excelLayoutFile = csvFilePath + ".layout.xlsx";
            try
            {
                if (System.IO.File.Exists(excelLayoutFile))
                    return;
                excelApp = new Microsoft.Office.Interop.Excel.Application();
                excelApp.Visible = false;
                excelWorkbook = excelApp.Workbooks.Add(Type.Missing);
                excelWorksheet1 = (Microsoft.Office.Interop.Excel._Worksheet)excelWorkbook.ActiveSheet;
                CreateExcelLayoutSheet(csvFilePath, excelWorksheet1);
                // The xlOpenXMLWorkbook format matches the .xlsx extension built above.
                excelWorkbook.SaveAs(excelLayoutFile, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook,
                    Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange,
                    Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
            }
            finally
            {
                Application.KillExcel(ref excelApp);
            }
        }

        /// <summary>
        /// Writes the table's headings into row 1 of layoutSheet and "xx" into row 2, which becomes
        /// the template data row. A heading cell that is empty gives an empty heading.
        /// </summary>
        internal static void CreateExcelLayoutSheet(string csvFilePath, Microsoft.Office.Interop.Excel._Worksheet layoutSheet)
        {
            Microsoft.Office.Interop.Excel.Application excel = null;
            Microsoft.Office.Interop.Excel._Workbook excelWorkbook = null;
            Microsoft.Office.Interop.Excel._Worksheet excelWorksheet = null;
            try
            {
                // The CSV opens in a separate Excel instance from the one that owns layoutSheet,
                // and only this instance is released here.
                excel = new Microsoft.Office.Interop.Excel.Application();

                excelWorkbook = (Microsoft.Office.Interop.Excel._Workbook)excel.Application.Workbooks.Open(csvFilePath, System.Type.Missing,
                   true, System.Type.Missing, System.Type.Missing, System.Type.Missing, true, System.Type.Missing,
                   System.Type.Missing, false, false, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing);
                excelWorksheet = excelWorkbook.Worksheets[1] as Microsoft.Office.Interop.Excel._Worksheet;

                int columnCount = excelWorksheet.UsedRange.Columns.Count;
                for (int c = 1; c <= columnCount; c++)
                {
                    string cellA1 = GetColumnName(c) + "1";
                    string text = Convert.ToString((object)excelWorksheet.Range[cellA1, cellA1].Value2);
                    layoutSheet.Cells[1, c] = text;
                    layoutSheet.Cells[2, c] = "xx";
                }
            }
            finally
            {
                Application.KillExcel(ref excel);
            }
        }

        /// <summary>
        /// Converts a 1-based column number to letters in base 26 with no zero digit. Tracing 702:
        /// 701 leaves remainder 25, giving Z, and then 25.96 is left. Its integer part gives
        /// another Z, so the result is ZZ.
        /// </summary>
        private static string GetColumnName(double columnNumber) //Key point is double division
        {
            columnNumber--;
            string columnName = "";
            string charDictionary = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";

            while (columnNumber >= 26)
            {
                double mod = columnNumber / 26;
                // Because the floor is subtracted, the remainder is always a whole number from 0
                // to 25.
                double remainder = (columnNumber - Math.Floor(mod) * 26);

                columnName = charDictionary[(int)remainder] + columnName;

                // Subtracting 1 from the quotient lets 26 map to Z before AA. For 27: columnNumber=26,
                // remainder 0 gives A, columnNumber becomes 0, which gives A, so the result is AA.
                columnNumber = mod - 1;
            }

            // The leftover value is below 26 but may carry a fraction, which the cast drops. An
            // input of 0 leaves -1 here and throws, which GetRange catches.
            columnName = charDictionary[(int)columnNumber] + columnName;

            return columnName;
        }


    }
}

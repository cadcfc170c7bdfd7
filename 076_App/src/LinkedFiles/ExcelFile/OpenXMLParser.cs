/*
 * Builds a grid of CCell objects from one worksheet of an Excel or CSV linked file. It reads
 * values, number formats, fonts, borders, alignment, sizes and merges from the OpenXML package,
 * while a read-only Excel COM instance supplies the sheet lookup, the print area and column widths
 * in points. CellCreator drives the whole process: it opens the workbook through Excel, reopens
 * the same file as a SpreadsheetDocument, fills the grid row by row, applies merged blocks and
 * then drops hidden rows, hidden columns and cells outside the print area. The private helpers
 * turn A1-style references into indices, place rows, cells and columns into arrays sized to the
 * grid, and translate style names into LineType and TextAlign values. Column widths come from
 * measuring the workbook's normal font with System.Drawing, so that whole Excel characters map
 * onto fractional graphic widths.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Bentley.Interop.MicroStationDGN;
using System.Runtime.InteropServices;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using ExcelX = Microsoft.Office.Interop.Excel;
using DocumentFormat.OpenXml.Spreadsheet;
using BELTALOR.Helpers;

namespace App.LinkedFiles.ExcelFile
{
    /// <summary>
    /// Stateless: every method works only on its arguments and locals, so calls don't depend on
    /// each other's order.
    /// </summary>
    internal static class OpenXMLParser
    {
        /// <summary>
        /// Create CCells from the excel table.  Set their values (including those with formulas), number format, line styles.
        /// </summary>
        public static CCell[,] CellCreator(LinkedFile linkedFile)
        {
            // These are Excel COM objects. ws ends up as the sheet whose name matched, or the
            // first sheet, and is used again for the OpenXML sheet lookup, the column widths and
            // the print area.
            ExcelX.Application xlApp = null;
            ExcelX.Workbook workBook = null;
            ExcelX.Sheets ExcelSheets = null;
            ExcelX.Worksheet ws = default(ExcelX.Worksheet);
            FileStream st = null;
            CCell[,] cellArray = null;
            // For CSV links this path is replaced by the workbook path that
            // ExcelTemplate.CreateCsvExcelFile returns, so both Excel and the OpenXML reader open
            // that workbook instead of the CSV.
            string file = linkedFile.AbsolutePath;

            try
            {

                if (linkedFile.Type == "CSV")
                {
                    file = ExcelTemplate.CreateCsvExcelFile(linkedFile);
                }

                // open workbook.
                xlApp = (ExcelX.Application)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("00024500-0000-0000-C000-000000000046")));

                // The third argument opens the workbook read-only. The FileStream below reads the
                // same path while this workbook stays open.
                workBook = xlApp.Workbooks.Open(file, Type.Missing, true, Type.Missing, Type.Missing, Type.Missing, true, Type.Missing, Type.Missing, false, false);
                ExcelSheets = workBook.Worksheets;

                // find worksheetId by name
                string worksheetId = "";
                // Both names are upper-cased, so the match ignores case. Excel sheet indices are
                // one-based, hence the loop runs from 1 to Count.
                string WSName = linkedFile.WorksheetName.ToUpper();
                for (int i = 1; i <= ExcelSheets.Count; i++)
                {
                    ws = ExcelSheets[i] as ExcelX.Worksheet;
                    if (WSName == ws.Name.ToUpper())
                    {
                        // GetPartById below uses the relationship id of the sheet with this name,
                        // looked up in the workbook part.
                        worksheetId = "rId" + i;
                        break;
                    }
                }

                // No sheet matched, so the code falls back to the first sheet.
                if (worksheetId == "")
                {
                    worksheetId = "rId1";
                    ws = ExcelSheets[1] as ExcelX.Worksheet;
                }


                double plotScale = Application.Settings.GetPlotScale(linkedFile);
                plotScale = 0.0833; // could vary, but for now it's as if 1:144 plot scale.
                // Each of these settings defaults to 1 when absent and is later multiplied by
                // plotScale for every cell.
                double excelFactor = Application.Settings.GetDouble(linkedFile, "Excel/Units/ExcelUnitFactor", 1d);
                double textFactor = Application.Settings.GetDouble(linkedFile, "Excel/Units/TextSizeFactor", 1d);
                double columnWidthFactor = Application.Settings.GetDouble(linkedFile, "Excel/Units/ColumnWidthFactor", 1d);
                double rowHeightFactor = Application.Settings.GetDouble(linkedFile, "Excel/Units/RowHeightFactor", 1d);
                double cellPadding = Application.Settings.GetDouble(linkedFile, "Excel/Units/CellPadding", 1d);

                // open stream - MicroStation pukes when SpreadsheetDocument.Open auto-opens the document.
                st = new FileStream(file, FileMode.Open, System.IO.FileAccess.Read, FileShare.ReadWrite);

                // The package is opened read-only from the stream. Disposing it at the end of the
                // using block happens before the finally block closes the stream.
                using (SpreadsheetDocument spreadsheetDocument = SpreadsheetDocument.Open(st, false))

                {
                    // get spreadsheet parts
                    WorkbookPart workbookPart = spreadsheetDocument.WorkbookPart;// get workbook
                    Workbook wb                   = workbookPart.Workbook;     // get workbook properties
                    // The id actually used comes from here: the relationship id of the workbook's
                    // Sheet element whose Name equals ws.Name exactly. It overwrites the rId value
                    // set above, and First throws if no Sheet has that name.
                    worksheetId = wb.Descendants<Sheet>().First(s => s.Name.Value == ws.Name).Id.Value;
                    WorksheetPart worksheetPart   = (WorksheetPart)workbookPart.GetPartById(worksheetId); // get worksheet part which is rId#
                    List<SheetDimension> dimensions = worksheetPart.Worksheet.Descendants<SheetDimension>().ToList();

                    // Only the first SheetDimension is read. The last cell of its ref sets the
                    // grid to rows 1..N and columns A..M, so a sheet whose used range starts at C5
                    // still gets a grid that begins at A1.
                    int rowsCount = RowDimensions(dimensions.ToList<SheetDimension>().ElementAt(0));

                    // get number of columns
                    int colCount = ColDimensions(dimensions.ToList<SheetDimension>().ElementAt(0));

                    // create cell array
                    cellArray = new CCell[rowsCount, colCount];

                    // get columns and widths
                    List<Column> worksheetColumns = worksheetPart.Worksheet.Descendants<Column>().ToList();
                    // Widths come from the Excel COM sheet, in points, with one entry per grid
                    // column.
                    List<double> colWidth = GetColumnWidths(ws, workBook, xlApp, worksheetColumns, colCount);

                    // get rows and heights
                    List<DocumentFormat.OpenXml.Spreadsheet.Row> worksheetRows = worksheetPart.Worksheet.Descendants<DocumentFormat.OpenXml.Spreadsheet.Row>().ToList();
                    // rows holds one slot per grid row. Rows absent from the XML stay null and
                    // fall back to the default height below.
                    DocumentFormat.OpenXml.Spreadsheet.Row[] rows = SetRows(worksheetRows, rowsCount);

                    // get sheet formatted properties - including default cell height
                    List<SheetFormatProperties> sheetFormatedProperties = worksheetPart.Worksheet.Descendants<SheetFormatProperties>().ToList();

                    //// get Workbook styles.  Formatting is assigned to the cell index.
                    WorkbookStylesPart wbsp = workbookPart.WorkbookStylesPart;
                    // These lists are indexed by the ids stored in CellFormat entries (FontId,
                    // BorderId). Each list must therefore keep its entries in stylesheet order,
                    // with one FontSize and one FontName per font.
                    List<CellFormat> cellFormat = wbsp.Stylesheet.Descendants<CellFormat>().ToList();
                    List<FontSize> fontSize = wbsp.Stylesheet.Descendants<FontSize>().ToList();
                    List<FontName> fontName = wbsp.Stylesheet.Descendants<FontName>().ToList();
                    List<DocumentFormat.OpenXml.Spreadsheet.Font> fontBoldItalic = wbsp.Stylesheet.Descendants<DocumentFormat.OpenXml.Spreadsheet.Font>().ToList();
                    List<Border> borderStyle = wbsp.Stylesheet.Descendants<Border>().ToList();
                    List<NumberingFormat> numberFormat = wbsp.Stylesheet.Descendants<NumberingFormat>().ToList();

                    //// get cells
                    List<Cell> cellList = worksheetPart.Worksheet.Descendants<Cell>().ToList();
                    // cellFormats[0] is used only for its Count attribute, which feeds addCount
                    // below.
                    List<CellFormats> cellFormats = wbsp.Stylesheet.Descendants<CellFormats>().ToList();

                    //// get shared string table part
                    SharedStringTablePart shareStringPart = workbookPart.SharedStringTablePart;

                    // GET ShowZeros, excel allows each worksheet to have a different setting.
                    SheetView sheetView = worksheetPart.Worksheet.SheetViews.FirstOrDefault() as SheetView;
                    // A missing showZeros attribute means zeros are shown.
                    bool showZeros = (sheetView.ShowZeros != null) ? sheetView.ShowZeros.Value : true;

                    // If the workbook has no shared string part, shareStringPart is null, the
                    // access below throws, and sis stays empty.
                    List<SharedStringItem> sis = new List<SharedStringItem>();
                    try
                    {
                        sis = shareStringPart.SharedStringTable.Elements<SharedStringItem>().ToList();
                    }
                    catch { };   // sometimes wrong.

                    Dictionary<string, string> numberFormats = GetNumberFormats(numberFormat);
                    // cells places each XML Cell at its row and column. Positions with no Cell
                    // element stay null and produce a CCell with no value.
                    Cell[,] cells = SetCells(cellList, rowsCount, colCount);

                    for (int r = 0; r < rowsCount; r++)
                    {
                        for (int c = 0; c < colCount; c++)
                        {
                            // setup the cellArray
                            CCell cc = new CCell();
                            cc.Row = r;
                            cc.Col = c;

                            // Every factor scales Excel units by plotScale times the
                            // ExcelUnitFactor setting. For example, with plotScale 0.0833,
                            // excelFactor 1 and textFactor 2, TextSizeFactor is 0.1666.
                            cc.ExcelUnitFactor = plotScale * excelFactor;
                            cc.TextSizeFactor = cc.ExcelUnitFactor * textFactor;
                            cc.ColumnWidthFactor = cc.ExcelUnitFactor * columnWidthFactor;
                            cc.RowHeightFactor = cc.ExcelUnitFactor * rowHeightFactor;
                            cc.CellPadding = cc.ExcelUnitFactor * cellPadding;

                            // row heights
                            if (rows[r] == null || rows[r].Height == null)
                            {
                                // use default
                                cc.Height = sheetFormatedProperties[0].DefaultRowHeight * cc.RowHeightFactor;
                            }
                            else
                            {
                                // Row heights and DefaultRowHeight are in points.
                                // sheetFormatedProperties[0] must exist whenever a row lacks its
                                // own height.
                                cc.Height = rows[r].Height * cc.RowHeightFactor;
                            }

                            // Column Width
                            cc.Width = colWidth[c] * cc.ColumnWidthFactor;

                            // cell value, may  be string - need to add value from shareString table.
                            Cell theCell = cells[r, c];
                            int index = 0;      // Cell Format reference
                            int cellFormatCount = cellFormat.Count();
                            // Descendants<CellFormat> lists the cell style formats ahead of the
                            // cell formats, so addCount is the number of entries before the cell
                            // formats. For example, 3 style formats plus 10 cell formats give
                            // addCount 3, and StyleIndex 4 reads entry 7. A cell without a
                            // StyleIndex reads entry 0.
                            Int64 addCount = (cellFormatCount - cellFormats[0].Count.Value);
                            bool isNumber = false;
                            // A null cell keeps index 0, has no value and leaves isNumber false.
                            if (theCell != null)
                            {
                                // style index if applicable
                                if (theCell.StyleIndex != null)
                                    index = Convert.ToInt32(theCell.StyleIndex.Value + addCount); //  background color, fonts, alignment, wrap, border lineweight+color
                                                                                                  // shared string
                                if (theCell.DataType != null && theCell.DataType.Value == CellValues.SharedString && theCell.CellValue != null) //This is the tell tell sign that we are dealing with a shared string and must go look it up.
                                {
                                    // For shared strings the stored text is a zero-based index
                                    // into sis; for example, "3" reads the fourth item.
                                    int siIndex = int.Parse(theCell.CellValue.Text);
                                    cc.Value = sis[siIndex].InnerText;
                                }
                                else if (theCell.CellValue != null)
                                {
                                    // formula
                                    cc.Value = theCell.CellValue.Text;
                                    // Every other cell with a value, formula results included, is
                                    // flagged as a number whatever its DataType.
                                    cc.IsNumber = true;
                                    isNumber = true;
                                }
                            }
                            // With zeros hidden, a value made only of '0' characters and
                            // whitespace is blanked and no longer treated as a number. See IsZero
                            // for which strings qualify.
                            if (!showZeros && IsZero(cc.Value))
                            {
                                cc.IsNumber = false;
                                isNumber = false;
                                cc.Value = "";
                            }



                            // NumberFormatId is read from the same combined-list entry that later
                            // supplies the font and border ids.
                            uint formatID = cellFormat[Convert.ToInt32(index)].NumberFormatId.Value;  // this is the unique number format identifier
                            string numberFormatString = "";
                            // TryGetValue leaves numberFormatString null for ids found neither in
                            // the file nor in the built-in table. That skips the formatting below
                            // and stores null in NumberFormat.
                            numberFormats.TryGetValue(formatID.ToString(), out numberFormatString);

                            // Id 0 and non-number cells are left as read. The conversion uses the
                            // current culture, and the empty catch leaves the value unchanged when
                            // conversion or formatting fails. For example, "1234.5" with id 4
                            // ("#,##0.00") becomes "1,234.50" under an English culture.
                            if (formatID != 0 & numberFormatString != null & isNumber)
                            {
                                try
                                {
                                    // have to convert value to Double or a format with symbols, thousand separators or decimal digits wont work.
                                    cc.Value = Convert.ToDouble(cc.Value).ToString(numberFormatString);
                                }
                                catch { };
                            }
                            cc.NumberFormat = numberFormatString;

                            // each CellFormat has a fontID
                            uint fontID = cellFormat[Convert.ToInt32(index)].FontId.Value;
                            // fontID indexes the FontSize, FontName and Font lists in parallel.
                            cc.FontSize = fontSize[Convert.ToInt32(fontID)].Val.Value;
                            cc.FontName = (string)fontName[Convert.ToInt32(fontID)].Val;

                            // Only the presence of the Bold and Italic elements is tested, not
                            // their values.
                            if (fontBoldItalic[Convert.ToInt32(fontID)].Bold != null)
                                cc.IsFontBold = true;

                            if (fontBoldItalic[Convert.ToInt32(fontID)].Italic != null)
                                cc.IsFontItalic = true;

                            //// border style, see: OpenXML Docs
                            uint cf = cellFormat[Convert.ToInt32(index)].BorderId.Value;
                            // Each border edge without a style gives LineType.None; otherwise
                            // linetype maps the style name.
                            if (borderStyle[Convert.ToInt32(cf)].BottomBorder.Style == null)
                                cc.BottomLine = LineType.None;
                            else
                                cc.BottomLine = linetype(borderStyle[Convert.ToInt32(cf)].BottomBorder.Style.InnerText);

                            if (borderStyle[Convert.ToInt32(cf)].TopBorder.Style == null)
                                cc.TopLine = LineType.None;
                            else
                                cc.TopLine = linetype(borderStyle[Convert.ToInt32(cf)].TopBorder.Style.InnerText);

                            if (borderStyle[Convert.ToInt32(cf)].LeftBorder.Style == null)
                                cc.LeftLine = LineType.None;
                            else
                                cc.LeftLine = linetype(borderStyle[Convert.ToInt32(cf)].LeftBorder.Style.InnerText);

                            if (borderStyle[Convert.ToInt32(cf)].RightBorder.Style == null)
                                cc.RightLine = LineType.None;
                            else
                                cc.RightLine = linetype(borderStyle[Convert.ToInt32(cf)].RightBorder.Style.InnerText);

                            // Excel no longer puts single borders - so we need to look back and adopt  Left and Top Borders for every cell.
                            CCell previousColumnCell = GetCell(r, c - 1, cellArray);
                            CCell previousRowCell = GetCell(r - 1, c, cellArray);

                            // A left edge with no style of its own takes the left neighbour's
                            // right line, and a top edge takes the upper neighbour's bottom line.
                            // A border stored on only one side of a shared edge thus appears on
                            // both cells.
                            if (previousColumnCell != null && borderStyle[Convert.ToInt32(cf)].LeftBorder.Style == null)
                            {
                                cc.LeftLine = previousColumnCell.RightLine;
                            }

                            if (previousRowCell != null && borderStyle[Convert.ToInt32(cf)].TopBorder.Style == null)
                            {
                                cc.TopLine = previousRowCell.BottomLine;
                            }

                            // text alignment, top, bottom, left, right
                            if (cellFormat[Convert.ToInt32(index)].Alignment == null )
                            {  //use Excel General Defaults
                                cc.HorizontalTextAlignment = TextAlign.Left;
                                cc.VerticalTextAlignment = TextAlign.Bottom;
                                cc.TextRotation = 0;
                                if (isNumber) { cc.HorizontalTextAlignment = TextAlign.Right;  };

                            }
                            else
                            { // alignment wins
                                // With an Alignment element the number rule no longer applies. A
                                // missing horizontal or vertical value falls back to left or
                                // bottom, and TextRotation is copied as stored.
                                if (cellFormat[Convert.ToInt32(index)].Alignment.Horizontal == null) { cc.HorizontalTextAlignment = TextAlign.Left; }
                                else { cc.HorizontalTextAlignment = AlignmentType(cellFormat[Convert.ToInt32(index)].Alignment.Horizontal.InnerText); };
                                if (cellFormat[Convert.ToInt32(index)].Alignment.Vertical == null) { cc.VerticalTextAlignment = TextAlign.Bottom; }
                                else { cc.VerticalTextAlignment = AlignmentType(cellFormat[Convert.ToInt32(index)].Alignment.Vertical.InnerText); };
                                if (cellFormat[Convert.ToInt32(index)].Alignment.TextRotation == null) { cc.TextRotation = 0; }
                                else { cc.TextRotation = cellFormat[Convert.ToInt32(index)].Alignment.TextRotation.Value; };
                            }

                            cellArray[r, c] = cc;

                        }

                    }

                    // Take care of merged cells -----------------------------------

                    List<MergeCell> mergedCells = worksheetPart.Worksheet.Descendants<MergeCell>().ToList();
                    // GetMergedCells edits cellArray in place and returns that same array, so cm
                    // and cellArray refer to the same cells.
                    CCell[,] cm = GetMergedCells(mergedCells, cellArray);

                    // move borders when transforming merged cells.

                    foreach (var mc in mergedCells)
                    {
                        // A reference such as "B2:D4" yields startCol 1, startRow 1, endCol 3 and
                        // endRow 3, all zero-based.
                        int startCol = ConvertBase(BBRegEx.Matches(mc.Reference.Value, @"[A-Z]+")[0]) - 1;
                        int startRow = Convert.ToInt32(BBRegEx.Matches(mc.Reference.Value, @"[0-9]+")[0]) - 1;
                        int endCol = ConvertBase(BBRegEx.Matches(mc.Reference.Value, @"[A-Z]+")[1]) - 1;
                        int endRow = Convert.ToInt32(BBRegEx.Matches(mc.Reference.Value, @"[0-9]+")[1]) - 1;
                        cellArray[startRow, startCol].MergedHeight = cm[startRow, startCol].MergedHeight;
                        cellArray[startRow, startCol].MergedWidth = cm[startRow, startCol].MergedWidth;
                        for (int r2 = startRow; r2 <= endRow; r2++)
                        {
                            for (int c2 = startCol; c2 <= endCol; c2++)
                            {
                                cellArray[r2, c2].BottomLine = cm[r2, c2].BottomLine;
                                cellArray[r2, c2].TopLine = cm[r2, c2].TopLine;
                                cellArray[r2, c2].RightLine = cm[r2, c2].RightLine;
                                cellArray[r2, c2].LeftLine = cm[r2, c2].LeftLine;

                            }

                        }
                    }

                    // ----------- manage hidden rows and columns ----
                    // get column attributes and remove hidden

                    Column[] worksheetHiddenColumns = GetColumns(worksheetColumns, colCount);


                    // hRows has rowsCount entries and hCols has colCount entries. Both are indexed
                    // by the original zero-based grid position that each CCell keeps in Row and
                    // Col.
                    int hRowsCount = 0;
                    int hColsCount = 0;
                    bool[] hRows = GetHiddenRows(rows, out hRowsCount);
                    bool[] hCols = GetHiddenColumns(worksheetHiddenColumns, out hColsCount);

                    // investigate whether a print area is set.
                    int rowStart = 0;
                    int rowEnd = 0;
                    int colStart = 0;
                    int colEnd = 0;
                    bool printArea = false;
                    // Only links with TablePrintArea set consult Excel's print area. PrintArea
                    // returns false for an empty one, which leaves printArea off.
                    if (linkedFile.TablePrintArea)
                    {
                        printArea = PrintArea(ws.PageSetup.PrintArea, out rowStart, out colStart, out rowEnd, out colEnd);
                    }



                    // remove columns and rows that are hidden or outside of print area.
                    Array2D<CCell> CA = new Array2D<CCell>();
                    // The predicate marks a cell when its row or column is hidden, or when it lies
                    // outside the print area.
                    CA.Set(cellArray);
                    CA.DeleteWhere(a => {
                        bool test = false;
                        if (hRowsCount > 0 || hColsCount > 0)
                        {
                            test |= hRows[a.Row];
                            test |= hCols[a.Col];
                        }
                        if (printArea)
                        {
                            // Print-area bounds are one-based and inclusive, hence Row + 1 and Col
                            // + 1. For "$A$1:$F$20", rows 0..19 and columns 0..5 are not marked.
                            test |= (a.Row + 1 < rowStart);
                            test |= (a.Row + 1 > rowEnd);
                            test |= (a.Col + 1 < colStart);
                            test |= (a.Col + 1 > colEnd);
                        }
                        return test;
                    });
                    cellArray = CA.GetArray();
                }

                // The timestamp comes from the linked file itself, which for CSV links is the CSV
                // rather than the generated workbook.
                linkedFile.TimeStamp = File.GetLastWriteTime(linkedFile.AbsolutePath);

                if (linkedFile.Type == "CSV")
                
                {   //might not exist, but will checked in the Update Linked File command.
                    string templateFile = linkedFile.AbsolutePath + ".layout.xlsx";
                    // For CSV links, file is the workbook from CreateCsvExcelFile, and its write
                    // time is stored as the layout timestamp.
                    if (File.Exists(file))
                    {
                        linkedFile.LayoutFileTimeStamp = File.GetLastWriteTime(file);
                    }
                }
                }

            finally
            {
                // stream
                if (st != null)
                {
                    // The finally block runs on success and on exceptions, so the stream is closed
                    // and xlApp is passed to Application.KillExcel either way. Any exception still
                    // propagates to the caller.
                    st.Close();
                }

                // Excel
                Application.KillExcel(ref xlApp);
            }

            // Return cell array
            return cellArray;
        }

        /// <summary>
        /// Every '0' is removed after trimming, so "0", " 00 " and "" count as zero, while "0.0"
        /// (which leaves ".") and "-0" do not. null is never zero.
        /// </summary>
        private static bool IsZero(string value)
        {
            if (value == null) return false;
            value = value.Trim();
            value = value.Replace("0", "");
            if (value == "") return true;
            return false;
        }
        /// <summary>
        /// Returns null for any position outside the array, so callers can probe r-1 or c-1 at the
        /// grid's edge without their own checks.
        /// </summary>
        private static CCell GetCell(int row, int col, CCell[,] cells)
        {
            if (row > cells.GetLength(0) - 1) return null;
            if (col > cells.GetLength(1) - 1) return null;
            if (row < 0) return null;
            if (col < 0) return null;
            return cells[row, col];
        }

        /// <summary>
        /// Reads the first two letter groups and digit groups of an A1-style range, so '$' signs
        /// don't matter. "$B$3:$D$9" gives colStart 2, rowStart 3, colEnd 4 and rowEnd 9, all
        /// one-based. A single cell such as "C4" makes start equal end. For null or empty text it
        /// returns false with all outputs 0.
        /// </summary>
        private static bool PrintArea(string printArea, out int rowStart, out int colStart, out int rowEnd, out int colEnd)
        {
            rowStart = 0;
            rowEnd = 0;
            colStart = 0;
            colEnd = 0;
            if (printArea == null || printArea == "") return false;
            string[] alpha = BBRegEx.Matches(printArea, @"[A-Z]+");
            string[] numeric = BBRegEx.Matches(printArea, @"[0-9]+");
            colStart = ConvertBase(alpha[0]);
            rowStart = Convert.ToInt32(numeric[0]);
            if (alpha.Length == 1)
            {
                colEnd = colStart;
                rowEnd = rowStart;
            }
            else
            {
                rowEnd = Convert.ToInt32(numeric[1]);
                colEnd = ConvertBase(alpha[1]);              
            }
            return true;
        }

        /// <summary>
        /// Produces one flag per slot of rows, in order; null slots and rows without a Hidden
        /// attribute count as visible. numHidden counts the true flags, which lets the caller skip
        /// the hidden tests when it is 0.
        /// </summary>
        private static bool[] GetHiddenRows(DocumentFormat.OpenXml.Spreadsheet.Row[] rows, out int numHidden)
        {
            numHidden = 0;
            List<bool> isHidden = new List<bool>();
            foreach (DocumentFormat.OpenXml.Spreadsheet.Row row in rows)
            {                
                if (row != null && row.Hidden != null)
                {
                    isHidden.Add(row.Hidden.Value);
                    if (row.Hidden.Value) numHidden += 1;
                }
                else isHidden.Add(false);
            }
            return isHidden.ToArray();
        }
        /// <summary>
        /// Spreads each Column element over the zero-based slots Min-1..Max-1; for example, Min 2
        /// and Max 4 fill slots 1..3. A later element overwrites an earlier one, slots that no
        /// element covers stay null, and Max is clamped to the grid width.
        /// </summary>
        private static DocumentFormat.OpenXml.Spreadsheet.Column[] GetColumns(List<Column> columns, int colCount)
        {           
            DocumentFormat.OpenXml.Spreadsheet.Column[] retCols = new DocumentFormat.OpenXml.Spreadsheet.Column[colCount];
            foreach (var c in columns)
            {
                int min = (int)c.Min.Value - 1;
                int max = (int)c.Max.Value - 1;
                if (max>colCount-1) max = colCount-1;   // an Excel file can have spurious columns, ignore those.
                for (int i = min; i <= max; i++)
                {
                    retCols[i] = c;
                }
            }
            
            return retCols;
        }

        /// <summary>
        /// Applies the same rule as GetHiddenRows to the per-slot columns from GetColumns, so the
        /// result has one entry per grid column.
        /// </summary>
        private static bool[] GetHiddenColumns(DocumentFormat.OpenXml.Spreadsheet.Column[] columns, out int numHidden)
        {
            numHidden = 0;
            List<bool> isHidden = new List<bool>();
            foreach (var col in columns)
            {
                if (col != null && col.Hidden != null)
                {
                    isHidden.Add(col.Hidden.Value);
                    if (col.Hidden.Value) numHidden += 1;
                }
                else
                {
                    isHidden.Add(false);
                }
            }
            return isHidden.ToArray();
        }

        /// <summary>
        /// Maps number-format ids, as strings, to format codes: first the custom formats the file
        /// declares, then a fixed table of built-in ids. Dictionary.Add throws if the file itself
        /// declares one of those built-in ids.
        /// </summary>
        private static Dictionary<string, string> GetNumberFormats(List<NumberingFormat> formats)
        {
            Dictionary<string, string> ret = new Dictionary<string, string>();
            foreach (var format in formats)
            {
                UInt32Value id = format.NumberFormatId;
                string code = format.FormatCode;
                ret.Add(id, code);
            }
            // add the default
            ret.Add("1", "0");
            ret.Add("2", "0.00");
            ret.Add("3", "#,##0");
            ret.Add("4", "#,##0.00");
            ret.Add("9", "0%");
            ret.Add("10", "0.00%");
            ret.Add("11", "0.00E+00");
            ret.Add("12", "# ?/?");
            ret.Add("13", "# ??/??");
            ret.Add("14", "mm-dd-yy");
            ret.Add("15", "d-mmm-yy");
            ret.Add("16", "d-mmm");
            ret.Add("17", "mmm-yy");
            ret.Add("18", "h:mm AM/PM");
            ret.Add("19", "h:mm:ss AM/PM");
            ret.Add("20", "h:mm");
            ret.Add("21", "h:mm:ss");
            ret.Add("22", "m/d/yy h:mm");
            ret.Add("37", "#,##0 ;(#,##0)");
            ret.Add("38", "#,##0 ;[Red](#,##0)");
            ret.Add("39", "#,##0.00;(#,##0.00)");
            ret.Add("40", "#,##0.00;[Red](#,##0.00)");
            ret.Add("45", "mm:ss");
            ret.Add("46", "[h]:mm:ss");
            ret.Add("47", "mmss.0");
            ret.Add("48", "##0.0E+0");
            ret.Add("49", "@");
            return ret;
        }

        /// <summary>
        /// Converts column letters to a one-based column number in base 26 with A=1: "A" is 1, "Z"
        /// is 26 and "AB" is 1*26 + 2 = 28. Only upper-case A to Z give meaningful values.
        /// </summary>
        private static int ConvertBase(string input)
        {
            double columnNumber = 0;
            for (int i = input.Length; i > 0; i--)
            {
                char c = input[input.Length-i];
                int value =  Convert.ToInt32(c) - Convert.ToInt32('A') + 1;
                columnNumber += value * Math.Pow(26, Convert.ToDouble(i-1));
            }
            return Convert.ToInt32(columnNumber);
        }

        /// <summary>
        /// Takes the last cell of the dimension ref, so "A1:F20" gives 20 rows. The grid always
        /// starts at row 1 and column A, and a ref with only one cell uses that cell.
        /// </summary>
        private static int RowDimensions(SheetDimension row)
        {
            // GetAttribute with an empty namespace reads the plain ref attribute, and the last
            // digit group is the last row number.
            string theRef = row.GetAttribute("ref", "").Value;
            string theRef2 = BBRegEx.Matches(theRef, @"[0-9]+").Last();
            return Convert.ToInt32(theRef2);
        }

        /// <summary>
        /// Takes the letters of the last cell, so "A1:F20" gives 6 columns.
        /// </summary>
        private static int ColDimensions(SheetDimension col)
        {
            col.GetAttribute("ref", "");
            string theRef = col.GetAttribute("ref", "").Value;
            // The last letter group, converted by ConvertBase, is the last column number.
            string theRef2 = BBRegEx.Matches(theRef, @"[A-Z]+").Last();
            return ConvertBase(theRef2);
        }
        /// <summary>
        /// Collapses Excel border style names into line kinds: thin becomes Normal; medium, thick
        /// and double become Bold; every hair, dotted, dashed or dash-dot style becomes Dotted. Any
        /// unlisted name yields Normal.
        /// </summary>
        private static LineType linetype(string border)
        {
            switch (border)
            {
                case "none":
                    return LineType.None;
                case "thin":
                    return LineType.Normal;
                case "medium":
                    return LineType.Bold;
                case "thick":
                    return LineType.Bold;
                case "double":
                    return LineType.Bold;
                case "hair":
                    return LineType.Dotted;
                case "dotted":
                    return LineType.Dotted;
                case "dashed":
                    return LineType.Dotted;
                case "mediumDashed":
                    return LineType.Dotted;
                case "dashDot":
                    return LineType.Dotted;
                case "mediumDashDot":
                    return LineType.Dotted;
                case "dashDotDot":
                    return LineType.Dotted;
                case "mediumDashDotDot":
                    return LineType.Dotted;
                case "slantDashDot":
                    return LineType.Dotted;
                default:
                    return LineType.Normal;
            }
        }

        /// <summary>
        /// Serves both horizontal and vertical values. Anything not listed, such as "justify" or
        /// "general", yields Left, even when passed a vertical alignment.
        /// </summary>
        private static TextAlign AlignmentType(string Alignment)
        {
            if (Alignment == "center")
                return TextAlign.Center;
            else if (Alignment == "top")
                return TextAlign.Top;
            else if (Alignment == "left")
                return TextAlign.Left;
            else if (Alignment == "right")
                return TextAlign.Right;
            else if (Alignment == "bottom")
                return TextAlign.Bottom;
            else
                return TextAlign.Left;

        }


        /// <summary>
        /// Places each Row element at slot RowIndex-1. The sheet dimension must therefore cover
        /// every row element, or the index falls outside the array.
        /// </summary>
        private static DocumentFormat.OpenXml.Spreadsheet.Row[] SetRows(List<DocumentFormat.OpenXml.Spreadsheet.Row> rowList, int rowCount)
        {
            DocumentFormat.OpenXml.Spreadsheet.Row[] ret = new DocumentFormat.OpenXml.Spreadsheet.Row[rowCount];
            foreach (DocumentFormat.OpenXml.Spreadsheet.Row r in rowList)
            {
                int i = Int32.Parse(r.RowIndex) - 1;
                ret[i] = r;
            }
            return ret;
        }

        private static Cell[,] SetCells(List<Cell> cellList, int rowCount, int colCount)
        {
            Cell[,] ret = new Cell[rowCount, colCount];
            foreach (Cell cell in cellList)
            {
                // A reference such as "C5" gives row 4 and column 2. Like SetRows, this relies on
                // the dimension covering every cell.
                int i = Convert.ToInt32(BBRegEx.Matches(cell.CellReference.Value, @"[0-9]+")[0]) - 1;
                int j = ConvertBase(BBRegEx.Matches(cell.CellReference.Value, @"[A-Z]+")[0]) - 1;
                ret[i, j] = cell;
            }
            return ret;
        }


        /// <summary>
        /// Returns one width in points per column 1..worksheetColumnsCount, adjusted so that each
        /// column shows the same whole number of the normal font's digits as Excel does.
        /// </summary>
        private static List<double> GetColumnWidths(ExcelX.Worksheet WS, ExcelX.Workbook workBook, ExcelX.Application excelApp, List<Column> worksheetColumns, int worksheetColumnsCount)
        {

            // with the columns width in Excel, only whole characters can be set, but graphics (MicroStation) can use fractions of a character.
            // It will then display .9, 1.0, 1.1...etc
            //
            // So the character count in worksheetColumns is only good in Excel.  For graphic display the column's width must be increased so that whole
            // characters match Excel.

            float fontPixels96ppi = GetFontSize(workBook, 96);  //normal font pixels when Excel's 96 dots per inch are used
            // The resolution is rounded to a whole percent of 96: 120 gives 1.25 and stays 120,
            // while 97 gives 1.01 and becomes 96.96.
            double ppi = GetDPI();     // the ppi we are using for MicroStation (graphic)
            ppi = Math.Round(100.0 * (ppi / 96.0)) / 100.0 * 96.0;
            double fontPixels = GetFontSize(workBook, (float)ppi);
            // Padding is the digit width times 0.636, rounded. With a 7-pixel digit that is 4.452,
            // so 4 pixels.
            int leftRightPadPixels96ppi = (int)Math.Round(fontPixels96ppi * .636, MidpointRounding.ToEven);

            List<double> ret = new List<double>();
            for (int i = 1; i <= worksheetColumnsCount; i++)
            {
                ExcelX.Range rng = WS.UsedRange;

                // Csv files are different!
                ExcelX.Range c = (ExcelX.Range)WS.Cells[1, i];

                // character width in the column
                double width = (double)c.Width;
                double origwidth = width; // not used

                // the timestable way of getting the widthinChars value.
                double widthOne = (double)c.ColumnWidth;
                

                // from research various MS documents come up with this formula:
                widthOne = UnRoundCharCount(fontPixels, widthOne); // this finds the nearest fraction to what the widthOne was supposed to be.

                // At any ppi other than 96, this value is replaced below by one derived from the
                // column's point width through GetRealCharCount.
                double widthInChars = widthOne; // <<<<<<<<<<<<<<<<<<<<<< THIS IS THE CHARACTER NUMBER OF COLUMN, BUT NO FRACTIONS > 0; TO MATCH EXCEL ONLY.

                // the Graphics rendering of a column, must be enhanced to match the whole characters in Excel.
                // first determine how many pixels there are in excel for that width which includes 4 pixels for padding
                
                if (ppi != 96)
                    widthInChars = GetRealCharCount(fontPixels, width); // calculate charcount using MS43 width and assuming 96 ppi

                // however, graphics may have its own fractional measurement - we want a precise character number that is less than the real value.
                widthInChars = FixCharCount(fontPixels96ppi, widthInChars);

                // This is from  https://msdn.microsoft.com/en-us/library/ms176138.aspx
                width = 0.75 * (fontPixels96ppi * widthInChars + leftRightPadPixels96ppi);
                // Example at 96 ppi with a 7-pixel digit and ColumnWidth 8.43: UnRoundCharCount
                // gives 8.4286, FixCharCount keeps it, and width = 0.75 * (7 * 8.4286 + 4) = 47.25
                // points. The 0.75 factor converts 96-ppi pixels to points.
                ret.Add(width);

            }

            return ret;
        }


        /// <summary>
        /// Snaps charCount to the nearest value floor(charCount) + k/fontSize, for k from 0 up to
        /// below fontSize, that is, to whole pixels of a fontSize-pixel digit. With fontSize 7,
        /// 8.43 becomes 8 + 3/7 = 8.4286. Since floor + 1 isn't a candidate, 8.95 stays at 8 + 6/7.
        /// </summary>
        private static double UnRoundCharCount(double fontSize, double charCount)
        {
            // find the char Width as it was supposed to be and not as truncated.
            double ret = Math.Floor(charCount);
            for (double i = 1; i < fontSize; i++)
            {
                double x = Math.Floor(charCount) + (i / fontSize);
                if (Math.Abs(x - charCount) < Math.Abs(ret - charCount)) ret = x;
            }
            return ret;
        }

        /// <summary>
        /// Returns the largest floor(charCount) + k/fontSize that does not exceed charCount. The
        /// loop steps one pixel at a time until it passes charCount, then steps back once. With
        /// fontSize 7, 8.5 gives 8 + 3/7 = 8.4286, and a whole 8 stays 8.
        /// </summary>
        private static double FixCharCount(double fontSize, double charCount)
        {
            double ret = Math.Floor(charCount);
            double i = 1;
            while (ret <= charCount) { ret = Math.Floor(charCount) + (i / fontSize); i = i + 1; };
            ret = ret - (1.0 / fontSize);
            return ret;
        }

        /// <summary>
        /// A dpi of 0 skips SetResolution, so this measures at the bitmap's own resolution.
        /// </summary>
        private static float GetFontSize(ExcelX.Workbook workBook)
        {
            return GetFontSize(workBook, 0);
        }

        /// <summary>
        /// Measures each digit of the workbook's normal font as drawn on a bitmap at the given dpi
        /// and returns the widest, in pixels. Ranges 1 to 10 pick out the ten digits 0 to 9 once
        /// each. The font size is in points, so the same font measures wider at a higher dpi.
        /// </summary>
        private static float GetFontSize(ExcelX.Workbook workBook, float dpi)
        {
            System.Drawing.Font normalFont = GetNormalFont(workBook);
            string test = "001234567890";
            List<CharacterRange> CharRanges = new List<CharacterRange>();
            for (int i = 1; i < 11; i++)
            {
                CharRanges.Add(new CharacterRange(i, 1));
            }
            StringFormat strFormat = new StringFormat();
            strFormat.SetMeasurableCharacterRanges(CharRanges.ToArray());
            Bitmap bmp = new Bitmap(800, 200);
            if (dpi > 0) bmp.SetResolution(dpi, dpi);

            Graphics g = Graphics.FromImage(bmp);

            Region[] theRegions = g.MeasureCharacterRanges(test, normalFont, new RectangleF(0, 0, 800, 200), strFormat);
            float ret = 0;
            for (int i = 0; i < 10; i++)
            {
                float thisW = theRegions[i].GetBounds(g).Width;
                if (thisW > ret) ret = thisW;
            }
            return (ret);

        }



        /// <summary>
        /// Returns the horizontal resolution that a Graphics created on a new bitmap reports.
        /// </summary>
        private static double GetDPI()
        {
            Bitmap bmp = new Bitmap(10, 10);
            Graphics g = Graphics.FromImage(bmp);
            return g.DpiX;
        }

        /// <summary>
        /// Turns a width in points into pixels at the current resolution, removes the padding and
        /// divides by the digit width. For example, at DpiX 120 a 48-point column is 80 pixels;
        /// with a 9-pixel digit the padding is 6, giving 74 / 9 = 8.22 characters.
        /// </summary>
        private static double GetRealCharCount(double fontPixels, double excelWidth)
        {
            // this tells us the MicrosStation (real) char number for whole chars in Excel.
            Bitmap bmp = new Bitmap(10, 10);
            Graphics g = Graphics.FromImage(bmp);
            double ppi96 = g.DpiX / 96.0;
            int x = (int)Math.Round((excelWidth / (3.0 / (4.0 * ppi96))), MidpointRounding.ToEven);
            int leftRightPadPixels = (int)Math.Round(fontPixels * .636, MidpointRounding.ToEven);
            x = x - leftRightPadPixels;
            double ret = x / fontPixels;
            return (ret);
        }

        /// <summary>
        /// Takes the name and size of the first workbook style named "normal", compared after
        /// trimming and lower-casing.
        /// </summary>
        private static System.Drawing.Font GetNormalFont(ExcelX.Workbook workBook)
        {
            string fontName = "";
            double fontSize = 0;

            foreach (ExcelX.Style style in workBook.Styles)
            {
                if (style.Name.Trim().ToLower() == "normal")
                {
                    fontName = (string)style.Font.Name;
                    fontSize = (double)style.Font.Size;
                    break;
                }
            }
            System.Drawing.Font normalFont = new System.Drawing.Font(fontName, (float)fontSize);
            return (normalFont);
        }


        /// <summary>
        /// For each merge range, gives all member CCells one shared rectangular array of the block
        /// and clears the lines on interior edges; edges on the block's outside keep their lines.
        /// It also adds the heights down the block's first column and the widths along its first
        /// row onto the top-left cell's MergedHeight and MergedWidth.
        /// </summary>
        private static CCell[,] GetMergedCells(List<MergeCell> mergedCells, CCell[,] cellArray)
        {
            // describes rectangular CCell blocks that must be merged.

            // overwrite the cellarray with these merged cells
            foreach (MergeCell mc in mergedCells)
            {
                int startCol = ConvertBase(BBRegEx.Matches(mc.Reference.Value, @"[A-Z]+")[0]) - 1;
                int startRow = Convert.ToInt32(BBRegEx.Matches(mc.Reference.Value, @"[0-9]+")[0]) - 1;
                int endCol = ConvertBase(BBRegEx.Matches(mc.Reference.Value, @"[A-Z]+")[1]) - 1;
                int endRow = Convert.ToInt32(BBRegEx.Matches(mc.Reference.Value, @"[0-9]+")[1]) - 1;

                int rows = endRow - startRow + 1;
                int cols = endCol - startCol + 1;

                CCell[,] theCells = new CCell[rows, cols];

                for (int i = startRow; i <= endRow; i++)
                {
                    for (int j = startCol; j <= endCol; j++)
                    {
                        theCells[i - startRow, j - startCol] = cellArray[i, j];
                        // theCells is created once per range, so every member's MergedCells refers
                        // to the same array object.
                        cellArray[i, j].MergedCells = theCells;
                        // all cells share the same array (as a reference)

                        // make all interior walls of the merged cell disappear.
                        if (j > startCol) cellArray[i, j].LeftLine = LineType.None;
                        if (j < endCol) cellArray[i, j].RightLine = LineType.None;

                        if (i > startRow) cellArray[i, j].TopLine = LineType.None;
                        if (i < endRow) cellArray[i, j].BottomLine = LineType.None;
                    }
                }

                // For "B2:C3" with row heights 15 and 20 and column widths 40 and 50, the top-left
                // cell gains 35 in MergedHeight and 90 in MergedWidth.
                for (int r = startRow; r <= endRow; r++)
                {
                    cellArray[startRow, startCol].MergedHeight += cellArray[r, startCol].Height;
                }

                for (int c = startCol; c <= endCol; c++)
                {
                    cellArray[startRow, startCol].MergedWidth += cellArray[startRow, c].Width;
                }

            }

            return cellArray;
        }

    }

}

/*
 * Converts a linked spreadsheet into MicroStation graphics and places or refreshes them in the
 * active model. A plain table flows from CreateExcelElements to CreateTableElements, which parses
 * the cells, splits them into tables, and draws each table. Drawing goes through DrawCells, which
 * emits text nodes and merged border lines, and the result is wrapped in one cell element. A
 * quantity report repeats that per numbered worksheet and can add title-block cells. The shared
 * LinkedFile field and the application's active text settings and justification are changed while
 * drawing, so the builders depend on the order of these calls. UpdateCellElements rebuilds the
 * graphics when the source file's timestamps change, then swaps them for the old element.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Bentley.Interop.MicroStationDGN;

namespace App.LinkedFiles.ExcelFile
{
    internal class ElementFactory
    {
        /// <summary>
        /// Set by CreateTableElements before any drawing. DrawLine, CreateTextNode and GetCADWidth
        /// read it to apply the linked file's settings, so they use whichever file was built last.
        /// </summary>
        private LinkedFile LinkedFile;

        /// <summary>
        /// Starts every factory with left-top text justification sent as an application key-in.
        /// </summary>
        internal ElementFactory()
        {
            SetTextAlignment(TextAlign.Left, TextAlign.Top);
        }

        /// <summary>
        /// The cell's lock flag is copied from the linked file before it is added to the model. Its
        /// data is then read back from the placed element. A positive ElementID means a row already
        /// exists and is updated; otherwise a new linked-file row is added.
        /// </summary>
        internal void AddGraphicsToActiveModel(CellElement cellElement, LinkedFile linkedFile)
        {
            cellElement.IsLocked = linkedFile.Locked;
            AddInMain.ComApp.ActiveModelReference.AddElement(cellElement);
            var xData = Application.Dgn.GetLinkedFileFromElement(cellElement);
            var elementID = linkedFile.ElementID;
            if (elementID > 0)
            {
                Application.Data.UpdateRow(elementID, xData);
            }
            else
            {
                Application.Data.AddLinkedFile(xData);
            }
        }

        /// <summary>
        /// A quantity report yields the per-sheet table cells plus any title-block cells. A plain
        /// file yields a single cell built at the model origin.
        /// </summary>
        internal List<CellElement> CreateExcelElements(LinkedFile linkedFile)
        {
            if (linkedFile.QtyReport)
            {
                return CreateQtyTableElements(linkedFile);
            }
            else
            {
                return CreateTableElements(linkedFile, 0, 0);
            }
        }

        /// <summary>
        /// arrayX and arrayY are unscaled offsets, multiplied by the plot scale here. Every split
        /// table is drawn and all the pieces are wrapped into one cell element at the scaled
        /// offset, so the returned list always holds exactly one cell.
        /// </summary>
        private List<CellElement> CreateTableElements(LinkedFile linkedFile, double arrayX, double arrayY)
        {
            // Must be set before drawing, because DrawLine and CreateTextNode read this field.
            LinkedFile = linkedFile;
            double scale = 1;
            if (linkedFile.PlotScale)
            {
                scale = Application.Dgn.PlotScale;
            }
            // The project settings and the file's active settings are applied before parsing, so
            // text created during measuring and drawing uses this file's style.
            Application.Settings.LoadProjectSettings(linkedFile);
            Application.Settings.SetExcelFileActiveSettings(linkedFile); // make sure correct text style is used
                                                                         // Convert excel table to cell table
            var startTime = DateTime.Now;
            CCell[,] cells = OpenXMLParser.CellCreator(linkedFile); // get cell data
            // Unparseable or non-positive values fall back to defaults. The header row count falls
            // back to 1 and the maximum size to 1000000. The array spacing falls back to a tenth
            // of the maximum. Example: TableWidth "4" at plot scale 50 gives maxWidth 200; a blank
            // TableArrayX parses to 0, so cellX becomes 20.
            var headerRow = GetInt(linkedFile.TableHeaderRows);
            if (headerRow <= 0)
                headerRow = 1;
            var maxWidth = GetDouble(linkedFile.TableWidth) * scale;
            if (maxWidth <= 0)
                maxWidth = 1000000;
            var maxHeight = GetDouble(linkedFile.TableHeight) * scale;
            if (maxHeight <= 0)
            {
                maxHeight = 1000000;
            }
            var cellX = GetDouble(linkedFile.TableArrayX) * scale;
            if (cellX <= 0)
                cellX = maxWidth * 0.1;
            var cellY = GetDouble(linkedFile.TableArrayY) * scale;
            if (cellY <= 0)
                cellY = maxHeight * 0.1;
            var repeatHeader = linkedFile.TableTitleCell;
            // repeatHeader and headerRow tell the splitter which top rows to carry onto each
            // piece. The max sizes and spacing decide where the pieces break and how far apart
            // they sit.
            Table[] tables = TableSplitting.SplitTable(cells, repeatHeader, headerRow, maxWidth, maxHeight, cellX, cellY);


            // Draw in Cad
            List<Element> elements = new List<Element>();
            foreach (var table in tables)
            {
                // Each table is shifted by the caller's offset, so quantity-report sheets land
                // side by side.
                table.X += arrayX * scale;
                table.Y += arrayY * scale;
                Element[] tableElements = DrawTableCell(table);
                elements.AddRange(tableElements);
            }

            Element[] elementArray = elements.ToArray();
            Point3d origin = new Point3d
            {
                X = arrayX * scale,
                Y = arrayY * scale,
                Z = 0.0
            };
            CellElement baseCell = AddInMain.ComApp.CreateCellElement1("PELTELIN.LDM.Excel", ref elementArray, ref origin);
            // The linked file's data is attached to the wrapping cell, which is how the element is
            // tied back to its linked file.
            Application.Dgn.SetPrimaryElementXData(baseCell, linkedFile);
            List<CellElement> result = new List<CellElement>();
            result.Add(baseCell);
            return result;
        }

        /// <summary>
        /// Worksheets are taken in workbook order while their names share the first sheet's prefix
        /// followed by a trailing number. Example: "Qty1", "Qty2", "Notes" builds two sheets and
        /// stops at "Notes". Each sheet becomes its own table cell, offset along X by
        /// QtyReportArrayX. A null return means the first name did not have that form.
        /// </summary>
        private List<CellElement> CreateQtyTableElements(LinkedFile linkedFile)
        {
            // Cleared at the start of each rebuild. UpdateCellElements reads the old value before
            // calling in here, so the previous secondary elements can still be deleted.
            linkedFile.SecondaryElementIDs = "";
            string cellLibrary = linkedFile.QtyReportCellLibrary;
            string sheetCellName = linkedFile.QtyReportCellName;
            List<string> worksheets = getExcelWorksheetNames(linkedFile.AbsolutePath);
            string firstWorksheet = worksheets[0];
            string prefix, suffix;
            // A null prefix means the first sheet name is not letters-then-number as
            // GetPrefixSuffix requires. Nothing is drawn and the user is told instead.
            GetPrefixSuffix(firstWorksheet, out prefix, out suffix);
            if (prefix == null)
            {
                System.Windows.Forms.MessageBox.Show("Invalid worksheet name. Must be prefix and a number");
                return null;
            }
            List<CellElement> reportElements = new List<CellElement>();
            List<Point3d> sheetOrigins = new List<Point3d>();
            CellElement sheetCell = null;
            string p2, s2;
            string originalWorksheet = linkedFile.WorksheetName;
            double x = 0;
            double scale = 1;
            if (linkedFile.PlotScale)
            {
                scale = Application.Dgn.PlotScale;
            }
            foreach (var worksheet in worksheets)
            {
                GetPrefixSuffix(worksheet, out p2, out s2);

                // The first non-matching name ends the loop entirely, so later matching sheets are
                // not reached.
                if (p2 == null || p2 != prefix)
                {
                    break;
                }
                linkedFile.WorksheetName = worksheet;
                // Cleared so the nested CreateTableElements call treats the sheet as a plain
                // table. The flag and the worksheet name are restored after the loop.
                linkedFile.QtyReport = false;
                // x stays unscaled here and CreateTableElements applies the plot scale.
                // CreateTableElements also stamps each sheet cell with the current worksheet name
                // and the cleared report flag.
                List<CellElement> elements = CreateTableElements(linkedFile, x, 0);
                // CreateTableElements always returns one cell, so this skip applies only if that
                // contract changes.
                if (elements.Count != 1)
                {
                    continue;
                }

                reportElements.AddRange(elements);
                if (linkedFile.QtyReportPlaceTitleBlock)
                {
                    // The title block sits at the table's X minus the X offset, and at the
                    // negative Y offset, both scaled. Example: scale 2, offsets 10 and 20, array
                    // spacing 500. Sheet 1 gets (-20, -40) and sheet 2 gets ((500-10)*2 = 980,
                    // -40).
                    Point3d sheetOrigin = new Point3d
                    {
                        X = (x - GetDouble(linkedFile.QtyReportCellOffsetX)) * scale,
                        Y = -(GetDouble(linkedFile.QtyReportCellOffsetY) * scale),
                        Z = 0
                    };
                    sheetOrigins.Add(sheetOrigin);
                }

                // The spacing is accumulated unscaled because the next CreateTableElements call
                // scales it.
                x += GetDouble(linkedFile.QtyReportArrayX);
            }

            // The worksheet name and report flag are restored before the first sheet cell is
            // stamped again. That cell then carries the report's own data instead of the last
            // sheet's.
            linkedFile.WorksheetName = originalWorksheet;
            linkedFile.QtyReport = true;
            if (reportElements.Count > 0)
            {
                Application.Dgn.SetPrimaryElementXData(reportElements[0], linkedFile);
            }

            // Title blocks are created only after all tables. They are appended after the table
            // cells, so index 0 stays the first sheet's table.
            foreach (var sheetOrigin in sheetOrigins)
            {
                sheetCell = createCellElement(sheetCellName, cellLibrary, sheetOrigin, scale);
                if (sheetCell != null)
                {
                    // GetSheetCells recognises title-block cells by this description, compared
                    // case-insensitively.
                    sheetCell.Description = "PELTELIN.LDM.Sheet";
                    reportElements.Add(sheetCell);
                }
            }
            
            return reportElements;
        }

        /// <summary>
        /// Wraps the given cells into one named cell at the model origin.
        /// </summary>
        private CellElement createCellElement(string cellName, List<CellElement> childElements)
        {
            Element[] elements = childElements.Cast<Element>().ToArray();
            Point3d origin;
            origin.X = 0;
            origin.Y = 0;
            origin.Z = 0;
            return AddInMain.ComApp.CreateCellElement1(cellName, ref elements, ref origin);
        }

        /// <summary>
        /// Worksheet indexes are 1-based. The workbook is closed without saving once the names are
        /// read.
        /// </summary>
        private List<string> getExcelWorksheetNames(string fullFilePath)
        {
            var exl = new BELTALOR.Helpers.ExcelDocument();
            exl.Load(fullFilePath, true);
            List<string> sheets = new List<string>();
            var sheetCount = exl.GetWorksheetCount();
            for (int sheet = 1; sheet <= sheetCount; sheet++)
            {
                sheets.Add(exl.GetWorksheetName(sheet));
            }
            exl.Exit(); // exit without saving
            return sheets;
        }

        /// <summary>
        /// Accepts only names with exactly one digit run, placed at the end and not at the start.
        /// "Qty12" gives prefix "Qty" and suffix "12". "12Qty", "Q1a" and "Q1x2" leave both outputs
        /// null.
        /// </summary>
        private void GetPrefixSuffix(string input, out string prefix, out string suffix)
        {
            prefix = null;
            suffix = null;
            string[] numbers = BELTALOR.Helpers.BBRegEx.Matches(input, "[0-9]+");
            if (numbers.Length != 1)
                return;
            int numberLocation = input.IndexOf(numbers[0]);
            if (input.Length != numberLocation + numbers[0].Length || numberLocation == 0)
                return;
            prefix = input.Substring(0, numberLocation);
            suffix = numbers[0];
        }

        /// <summary>
        /// Any parse failure returns 0, whether from null, empty text, bad format or overflow.
        /// Callers treat 0 or less as "use the default".
        /// </summary>
        private int GetInt(string stringValue)
        {
            int value = 0;
            try
            {
                value = int.Parse(stringValue);
            }
            catch { }
            return value;
        }

        /// <summary>
        /// Same fallback as GetInt: unparseable input yields 0, which callers replace with their
        /// defaults.
        /// </summary>
        private double GetDouble(string stringValue)
        {
            double value = 0;
            try
            {
                value = double.Parse(stringValue);
            }
            catch { }
            return value;
        }

        /// <summary>
        /// A rebuild runs when forceUpdate is set or a watched timestamp differs, and only if the
        /// source file exists. forceSave alone also rebuilds, even if the file is missing. The new
        /// graphics take the old cell's rotation, scale and origin before the old graphics are
        /// deleted. Any exception is reported rather than thrown.
        /// </summary>
        internal void UpdateCellElements(LinkedFile linkedFile, bool forceUpdate, bool forceSave)
        {
            try
            {
                Application.Settings.LoadProjectSettings(linkedFile);
                // check if file has a different time stamp than the linkedFile
                bool doUpdate = false;
                if (System.IO.File.Exists(linkedFile.AbsolutePath))
                {
                    if (forceUpdate)
                        doUpdate = true;
                    else
                    {
                        // Formatting and reparsing drops fractions of a second, so the comparison
                        // is at whole-second resolution.
                        DateTime originalTimestamp = DateTime.Parse(System.IO.File.GetLastWriteTime(linkedFile.AbsolutePath).ToString());
                        // check if csv has the same timestamp as the linkedFile
                        if (DateTime.Compare(originalTimestamp, linkedFile.TimeStamp) != 0)
                        {

                            doUpdate = true;
                        }

                        // check if layout.xlsx has the same timestamp as the linkedFile
                        if (!doUpdate && linkedFile.Type == "CSV")
                        {
                            // A CSV can have a companion layout workbook named after it. A change
                            // to that workbook alone also forces a rebuild.
                            string layoutFileLocation = linkedFile.AbsolutePath + ".layout.xlsx";
                            if (System.IO.File.Exists(layoutFileLocation))
                            {
                                originalTimestamp = DateTime.Parse(System.IO.File.GetLastWriteTime(layoutFileLocation).ToString());
                                // check if csv has the same timestamp as the linkedFile
                                if (DateTime.Compare(originalTimestamp, linkedFile.LayoutFileTimeStamp) != 0)
                                {
                                    doUpdate = true;
                                }
                            }
                        }
                    }
                }

                if (!doUpdate && !forceSave)
                {
                    return;
                }
                else
                {



                    long _id = linkedFile.ElementID;
                    // Read before CreateExcelElements, which resets SecondaryElementIDs for
                    // quantity reports. Without this, the old secondary elements could not be
                    // deleted.
                    string secondaryElementIDs = linkedFile.SecondaryElementIDs;
                    // The old graphics must still be in the active model as a cell. Otherwise
                    // nothing is rebuilt or deleted.
                    Element found = (Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref _id);
                    if (found == null)
                    {
                        return;
                    }

                    CellElement originalCell = found.AsCellElement();
                    if (originalCell == null)
                    {
                        return;
                    }




                    // Create new cell element(s)
                    List<CellElement> newCells = CreateExcelElements(linkedFile);
                    if (newCells == null || newCells.Count == 0)
                    {
                        return;
                    }
                    Point3d origin = new Point3d();
                    origin.X = originalCell.Origin.X;
                    origin.Y = originalCell.Origin.Y;
                    origin.Z = originalCell.Origin.Z;
                    // The new cells are built around the model origin. Applying rotation, then
                    // scale about (0,0,0), then the move reproduces the old placement. Moving
                    // first would rotate and scale around the wrong point.
                    Transform3d rotation = AddInMain.ComApp.Transform3dFromMatrix3d(originalCell.Rotation);
                    Point3d scale = originalCell.Scale;
                    Point3d fixedPoint = new Point3d();
                    fixedPoint.X = 0;
                    fixedPoint.Y = 0;
                    fixedPoint.Z = 0;

                    for (int i = 0; i < newCells.Count; i++)
                    {
                        newCells[i].Transform(rotation);
                        newCells[i].ScaleAll(fixedPoint, scale.X, scale.Y, scale.Z);
                        newCells[i].Move(origin);
                    }

                    // Delete old elements
                    AddGraphicsToActiveModel(newCells[0], linkedFile);
                    Application.Dgn.DeleteGraphics(_id, secondaryElementIDs);



                }
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }

        /// <summary>
        /// Returns the direct child cells whose description marks them as title-block sheets, as
        /// set in CreateQtyTableElements.
        /// </summary>
        private List<CellElement> GetSheetCells(CellElement element)
        {
            List<CellElement> result = new List<CellElement>();
            ElementEnumerator enumerator = element.GetSubElements();
            while (enumerator.MoveNext())
            {
                if (!enumerator.Current.IsCellElement())
                {
                    continue;
                }
                CellElement cell = ((Element)enumerator.Current).AsCellElement();
                if (cell.Description.ToLower().Contains("peltelin.ldm.sheet"))
                {
                    result.Add(cell);
                }
            }

            return result;
        }

        /// <summary>
        /// The table's X and Y become the top-left corner the cells are drawn from.
        /// </summary>
        private Element[] DrawTableCell(Table table)
        {
            return DrawCells(table.Cells, table.X, table.Y);
        }

        /// <summary>
        /// A mutable segment shared by reference across the per-cell line grids. Extending X2 or Y2
        /// through one grid entry extends the single line that later becomes one element.
        /// </summary>
        private class CLine
        {
            public double X1;
            public double Y1;
            public double X2;
            public double Y2;
            public LineType Type = LineType.None;
            public CLine(double x1, double y1, double x2, double y2, LineType type)
            {
                X1 = x1;
                Y1 = y1;
                X2 = x2;
                Y2 = y2;
                Type = type;
            }
        }
        /// <summary>
        /// Walks the grid row by row, left to right, from the top-left corner downward. Each
        /// non-null cell gets its text node and four border segments. A segment matching the one
        /// drawn for the neighbouring cell extends that line instead of starting a new one. All
        /// segments are turned into line elements at the end.
        /// </summary>
        private Element[] DrawCells(CCell[,] cells, double x, double y)
        {
            List<Element> elements = new List<Element>();

            CLine[,] topLines = new CLine[cells.GetLength(0), cells.GetLength(1)];
            CLine[,] leftLines = new CLine[cells.GetLength(0), cells.GetLength(1)];
            CLine[,] bottomLines = new CLine[cells.GetLength(0), cells.GetLength(1)];
            CLine[,] rightLines = new CLine[cells.GetLength(0), cells.GetLength(1)];

            List<CLine> lineElements = new List<CLine>();

            // work with merged cells
            double startingX = x;
            double currentX = x;
            double currentY = y;
            CCell cell = null;
            for (int i = 0; i < cells.GetLength(0); i++)
            {
                bool rowExists = false;
                for (int j = 0; j < cells.GetLength(1); j++)
                {
                    if (cells[i, j] == null)
                    {
                        continue;
                    }
                    rowExists = true;
                    cell = cells[i, j];

                    // The text is added before any lines, so the returned array holds all text
                    // first and lines after.
                    var text = CreateTextNode(currentX, currentY, cell);
                    if (text != null)
                        elements.Add((Element)text);

                    // Despite the names, `top` is the previous cell in the same row and `left` is
                    // the cell in the row above. A neighbour counts only if its height or width
                    // matches, so lines of unequal edges are never joined.
                    CCell top = GetCell(i, j - 1, cells);
                    CCell left = GetCell(i - 1, j, cells);

                    if (top != null)
                    {
                        if (top.Height != cell.Height)
                            top = null;
                    }
                    if (left != null)
                    {
                        if (left.Width != cell.Width)
                            left = null;
                    }

                    // draw top line
                    if (top != null && top.TopLine == cell.TopLine && cell.TopLine != LineType.None)
                    {
                        var line = topLines[i, j - 1];
                        topLines[i, j] = line;
                        line.X2 += cell.Width;
                    }
                    else
                    {
                        var line = new CLine(currentX, currentY, currentX + cell.Width, currentY, cell.TopLine);
                        lineElements.Add(line);
                        topLines[i, j] = line;
                    }
                    // draw bottom line
                    if (top != null && top.BottomLine == cell.BottomLine && cell.BottomLine != LineType.None)
                    {
                        var line = bottomLines[i, j - 1];
                        bottomLines[i, j] = line;
                        line.X2 += cell.Width;
                    }
                    else
                    {
                        var line = new CLine(currentX, currentY - cell.Height, currentX + cell.Width, currentY - cell.Height, cell.BottomLine);
                        lineElements.Add(line);
                        bottomLines[i, j] = line;
                    }
                    // draw left line
                    if (left != null && left.LeftLine == cell.LeftLine)
                    {
                        var line = leftLines[i - 1, j];
                        leftLines[i, j] = line;
                        line.Y2 -= cell.Height;
                    }
                    else
                    {
                        var line = new CLine(currentX, currentY, currentX, currentY - cell.Height, cell.LeftLine);
                        lineElements.Add(line);
                        leftLines[i, j] = line;
                    }
                    // draw right line
                    if (left != null && left.RightLine == cell.RightLine)
                    {
                        var line = rightLines[i - 1, j];
                        rightLines[i, j] = line;
                        line.Y2 -= cell.Height;
                    }
                    else
                    {
                        var line = new CLine(currentX + cell.Width, currentY, currentX + cell.Width, currentY - cell.Height, cell.RightLine);
                        lineElements.Add(line);
                        rightLines[i, j] = line;
                    }

                    currentX += cell.Width;
                }
                currentX = startingX;
                // Rows of only null cells do not move down. A filled row moves down by the height
                // of its last non-null cell.
                if (rowExists)
                    currentY -= cell.Height;
            }

            foreach (var li in lineElements)
            {
                elements.Add(DrawLine(li.X1, li.Y1, li.X2, li.Y2, li.Type));
            }

            return elements.ToArray();
        }

        /// <summary>
        /// Returns null outside the grid, so first-row and first-column cells have no neighbour to
        /// merge with.
        /// </summary>
        private CCell GetCell(int row, int col, CCell[,] cells)
        {
            if (row < 0 || row >= cells.GetLength(0))
                return null;
            if (col < 0 || col >= cells.GetLength(1))
                return null;
            return cells[row, col];
        }


        /// <summary>
        /// Draws one cell's visible borders and its text without any merging.
        /// </summary>
        private Element[] DrawCell(double x, double y, CCell cell)
        {
            List<Element> elements = new List<Element>();
            double width = cell.Width;
            double height = cell.Height;
            if (cell.RightLine != LineType.None)
                elements.Add(DrawLine(x + width, y, x + width, y - height, cell.RightLine)); // right line
            if (cell.LeftLine != LineType.None)
                elements.Add(DrawLine(x, y, x, y - height, cell.LeftLine)); // left line
            if (cell.BottomLine != LineType.None)
                elements.Add(DrawLine(x, y - height, x + width, y - height, cell.BottomLine)); // bottom line
            if (cell.TopLine != LineType.None)
                elements.Add(DrawLine(x, y, x + width, y, cell.TopLine));  // top line  
            var text = CreateTextNode(x, y, cell);
            if (text != null)
                elements.Add((Element)text);

            return elements.ToArray();
        }

        private LineElement DrawLine(double x1, double y1, double x2, double y2)
        {
            return DrawLine(x1, y1, x2, y2, LineType.Normal);
        }

        /// <summary>
        /// LineType.None produces no element. Any other type maps to a settings name, with "Normal"
        /// for types not listed, and that name picks the line style.
        /// </summary>
        private LineElement DrawLine(double x1, double y1, double x2, double y2, LineType type)
        {
            if (type == LineType.None)
            {
                return null;
            }
            Point3d point0;
            point0.X = x1;
            point0.Y = y1;
            point0.Z = 0.0;
            Point3d point1;
            point1.X = x2;
            point1.Y = y2;
            point1.Z = 0.0;
            string setting = "Normal";
            switch (type)
            {
                case LineType.Normal:
                    setting = "Normal";
                    break;
                case LineType.Dotted:
                    setting = "Dotted";
                    break;
                case LineType.Bold:
                    setting = "Bold";
                    break;
            }
            LineElement line = AddInMain.ComApp.CreateLineElement2(null, ref point0, ref point1);
            Application.Settings.SetExcelFileElementSettings(line, LinkedFile, setting);
            return line;
        }

        /// <summary>
        /// Blank values produce no node. The merged size overrides the cell size when non-zero, and
        /// the font size is scaled by TextSizeFactor. Numbers without a format are shortened by
        /// TruncateNumber; everything else is wrapped by BreakUpTextClean.
        /// </summary>
        private TextNodeElement CreateTextNode(double x, double y, CCell cell)
        {
            if (cell.Value == null || cell.Value.Trim() == "")
                return null;
            string value = cell.Value;
            double font_size = cell.FontSize;
            double cell_width = cell.MergedWidth == 0 ? cell.Width : cell.MergedWidth;
            double cell_height = cell.MergedHeight == 0 ? cell.Height : cell.MergedHeight;
            double buffer = cell.CellPadding;
            font_size *= cell.TextSizeFactor;

            TextAlign hori = cell.HorizontalTextAlignment;
            TextAlign vert = cell.VerticalTextAlignment;

            CMFunc truncationFunc = TruncateNumber;
            CMFunc breakUpFunc = BreakUpTextClean;

            var func = (cell.IsNumber && cell.NumberFormat == null) ? truncationFunc : breakUpFunc;

            // set alignment for rotated text
            if (cell.TextRotation == 90 || cell.TextRotation == 180)
            {
                if (cell.TextRotation == 90)
                {
                    if (vert == TextAlign.Top) hori = TextAlign.Right;
                    if (vert == TextAlign.Bottom) hori = TextAlign.Left;
                    if (vert == TextAlign.Center) hori = TextAlign.Center;
                    if (cell.HorizontalTextAlignment == TextAlign.Left) vert = TextAlign.Top;
                    if (cell.HorizontalTextAlignment == TextAlign.Right) vert = TextAlign.Bottom;
                    if (cell.HorizontalTextAlignment == TextAlign.Center) vert = TextAlign.Center;
                }
                if (cell.TextRotation == 180)
                {
                    if (vert == TextAlign.Top) hori = TextAlign.Left;
                    if (vert == TextAlign.Bottom) hori = TextAlign.Right;
                    if (vert == TextAlign.Center) hori = TextAlign.Center;
                    if (cell.HorizontalTextAlignment == TextAlign.Left) vert = TextAlign.Bottom;
                    if (cell.HorizontalTextAlignment == TextAlign.Right) vert = TextAlign.Top;
                    if (cell.HorizontalTextAlignment == TextAlign.Center) vert = TextAlign.Center;
                }

                SetTextAlignment(hori, vert);
                value = func(value, cell_height - buffer * 2, font_size, cell.FontName, cell.IsFontBold, cell.IsFontItalic);
            }
            else
            {
                value = func(value, cell_width - buffer * 2, font_size, cell.FontName, cell.IsFontBold, cell.IsFontItalic);
                SetTextAlignment(hori, vert);
            }

            // The justification uses the swapped alignments, but the position offsets below use
            // the cell's own alignment.
            hori = cell.HorizontalTextAlignment;
            vert = cell.VerticalTextAlignment;
            // The node is built at (0,0) and then moved, so its origin lands at the chosen anchor
            // point inside the cell.
            var text = CreateTextNode(0, 0, value, font_size, cell.FontName, cell.IsFontBold, cell.IsFontItalic);

            var range = text.Range;
            var width = Math.Abs(range.High.X - range.Low.X);
            var height = Math.Abs(range.High.Y - range.Low.Y);

            Point3d origin = new Point3d();
            // Example: a cell at (100, 50) that is 40 by 10 with padding 1 gives these origins.
            // Left/Top anchors at (101, 49), Center/Center at (120, 45) and Right/Bottom at (139,
            // 41).
            origin.X = x + horizOrigin(hori, cell_width, width, buffer);
            origin.Y = y + vertOrigin(vert, cell_height, height, buffer);

            text.Move(origin);
            // A TextRotation of 180 turns the node by three quarter-turns and 90 by one, both
            // about its placed origin.
            if (cell.TextRotation == 180)
            {
                text.RotateAboutZ(origin, Math.PI * 3 / 2);
            }
            if (cell.TextRotation == 90)
            {
                text.RotateAboutZ(origin, Math.PI / 2);
            }
            return text;

        }


        private TextNodeElement CreateTextNode(double x, double y, string value, double size)
        {
            return CreateTextNode(x, y, value, size, "", false, false);
        }

        /// <summary>
        /// The active text settings are changed first because the new node takes them from the
        /// application. Annotation scaling is turned off so the given size is used as-is. The node
        /// is built in memory and not added to the model.
        /// </summary>
        private TextNodeElement CreateTextNode(double x, double y, string value, double size, string font, bool isBold, bool isItalic)
        {
            Matrix3d matrix = AddInMain.ComApp.Matrix3dIdentity();
            Point3d point;
            point.Y = y;
            point.X = x;
            point.Z = 0.0;
            Application.Settings.SetExcelFileActiveSettings(LinkedFile, size, font, isBold, isItalic);
            AddInMain.ComApp.ActiveSettings.AnnotationScaleEnabled = false;
            TextNodeElement text = AddInMain.ComApp.CreateTextNodeElement2(null, ref point, ref matrix, false, null);
            Application.Settings.SetExcelFileElementSettings(text, LinkedFile);
            text.AddTextLine(value);
            return text;
        }

        private TextNodeElement CreateTextNode(string value, double size)
        {
            return CreateTextNode(0, 0, value, size);
        }

        /// <summary>
        /// Cells extend downward from their top edge, so every offset is zero or negative. Top is
        /// the padding below the edge, Center is half the height, and Bottom is the padding above
        /// the bottom edge.
        /// </summary>
        private double vertOrigin(TextAlign align, double CellHeight, double TextHeight, double buffer)
        {
            double origin = 0;
            if (align == TextAlign.Center)
            {
                origin = -CellHeight / 2;
                return origin;
            }
            if (align == TextAlign.Top)
            {
                origin = -buffer;
                return origin;
            }
            if (align == TextAlign.Bottom)
            {
                origin = -CellHeight + buffer;
                return origin;
            }
            return origin;
        }

        /// <summary>
        /// Offsets run right from the cell's left edge. Left is the padding, Center is half the
        /// width, and Right is the width less the padding.
        /// </summary>
        private double horizOrigin(TextAlign align, double CellWidth, double TextWidth, double buffer)
        {
            double origin = 0;
            if (align == TextAlign.Center)
            {
                origin = CellWidth / 2;
                return origin;
            }
            else
            {
                if (align == TextAlign.Left)
                {
                    origin = buffer;
                }
                if (align == TextAlign.Right)
                {
                    origin = CellWidth - buffer;
                }
            }
            return origin;
        }


        /// <summary>
        /// Each horizontal and vertical pair sends one key-in, whose two letters name the
        /// horizontal then vertical choice. This changes the application-wide justification used by
        /// every text node created afterwards.
        /// </summary>
        private void SetTextAlignment(TextAlign horizontal, TextAlign vertical)
        {
            if (horizontal == TextAlign.Center & vertical == TextAlign.Center) AddInMain.ComApp.CadInputQueue.SendKeyin("active tnj cc");
            if (horizontal == TextAlign.Center & vertical == TextAlign.Top) AddInMain.ComApp.CadInputQueue.SendKeyin("active tnj ct");
            if (horizontal == TextAlign.Center & vertical == TextAlign.Bottom) AddInMain.ComApp.CadInputQueue.SendKeyin("active tnj cb");
            if (horizontal == TextAlign.Left & vertical == TextAlign.Center) AddInMain.ComApp.CadInputQueue.SendKeyin("active tnj lc");
            if (horizontal == TextAlign.Left & vertical == TextAlign.Top) AddInMain.ComApp.CadInputQueue.SendKeyin("active tnj lt");
            if (horizontal == TextAlign.Left & vertical == TextAlign.Bottom) AddInMain.ComApp.CadInputQueue.SendKeyin("active tnj lb");
            if (horizontal == TextAlign.Right & vertical == TextAlign.Center) AddInMain.ComApp.CadInputQueue.SendKeyin("active tnj rc");
            if (horizontal == TextAlign.Right & vertical == TextAlign.Top) AddInMain.ComApp.CadInputQueue.SendKeyin("active tnj rt");
            if (horizontal == TextAlign.Right & vertical == TextAlign.Bottom) AddInMain.ComApp.CadInputQueue.SendKeyin("active tnj rb");
        }

        /// <summary>
        /// Scales X and Y by the plot scale with Z at 1. The currently attached cell library is
        /// swapped for the given one and stays attached after return. Any failure, or a cell name
        /// not found, yields null.
        /// </summary>
        private CellElement createCellElement(string cellName, string cellLibrary, Point3d origin, double scale)
        {
            try
            {
                Point3d axis;
                axis.X = scale;
                axis.Y = scale;
                axis.Z = 1;
                Matrix3d rotation = AddInMain.ComApp.Matrix3dIdentity();
                AddInMain.ComApp.DetachCellLibrary();
                AddInMain.ComApp.AttachCellLibrary(cellLibrary, default(MsdConversionMode));
                if (AddInMain.ComApp.IsCellLibraryAttached)
                {
                    if (findCellName(cellName))
                    {
                        return AddInMain.ComApp.CreateCellElement2(cellName, ref origin, ref axis, false, ref rotation);
                    }
                }
            }
            catch { }
            return null;
        }

        /// <summary>
        /// The requested name is trimmed and compared without case against every cell in the
        /// attached library.
        /// </summary>
        private bool findCellName(string cellName)
        {
            bool match = false;
            string cn = cellName.Trim().ToUpper();
            CellInformationEnumerator enumerator = AddInMain.ComApp.GetCellInformationEnumerator(false, false);
            while (enumerator.MoveNext())
            {
                if (cn == enumerator.Current.Name.ToUpper())
                {
                    match = true;
                }
            }

            return match;
        }
        /// <summary>
        /// Shared signature for the two text-fitting routines chosen in CreateTextNode.
        /// </summary>
        private delegate string CMFunc(string text, double max_length, double font_size, string font_name, bool italic, bool bold);
        /// <summary>
        /// Builds the number one character at a time, measuring each prefix as drawn text. Once a
        /// decimal point has been seen, an overflow rounds the whole value to the decimals that fit
        /// and returns that. Example: "123.4567" overflowing at the '6' keeps "123.45" and rounds
        /// to two places, giving "123.46". Before any point, an overflowing character is dropped
        /// and later ones are still tried.
        /// </summary>
        private string TruncateNumber(string number, double max_length, double font_size, string font_name, bool bold, bool italic)
        {
            string output = "";
            bool hasDecimal = false;
            foreach (char ch in number)
            {
                if (ch == '.')
                {
                    hasDecimal = true;
                }
                double RecordLength = GetCADWidth(output + ch, font_size, font_name, bold, italic);
                if (RecordLength > max_length)
                {
                    if (hasDecimal)
                    {
                        // truncate decimal points
                        double a = double.Parse(number);
                        if (ch == '.') a = Math.Round(a, 0);
                        else
                        {
                            int dec = output.IndexOf('.');
                            a = Math.Round(a, output.Length - 1 - dec);
                        }
                        return a.ToString();
                    }
                    continue;
                }
                output += ch;
            }
            return output;
        }
        /// <summary>
        /// Inserts line breaks at the last slash, comma, space, period or backslash before the text
        /// gets too wide, falling back to a hard break. `last` and `lastbreakcheck` are positions
        /// in the input, and extraNewLine counts inserted breaks to turn them into output
        /// positions. A break point at index 0 counts as none. Example: "ab cd" overflowing at the
        /// 'd' becomes "ab\n cd", then "ab\ncd" after the space cleanup.
        /// </summary>
        private string BreakUpTextClean(string text, double max_length, double font_size, string font_name, bool italic, bool bold)
        {
            // An empty trim-character array trims trailing white space.
            text = text.TrimEnd(new char[] { });

            string lastbreak = "";                       //store last suitable point for a break
            string breakPoints = "/, .\\";                  //inputs that are suitable waypoints
            int last = 0, lastbreakcheck = 0, extraNewLine = 0;       //drivers for break placement

            string output = "";
            for (int i = 0; i < text.Length; i++)
            {
                char ch = text[i];
                foreach (char point in breakPoints)
                {
                    if (ch == point)
                    {
                        lastbreakcheck = last;
                        last = i;
                    }
                }

                //check to see if text is too long  
                var RecordLength = GetCADWidth(output + ch, font_size, font_name, bold, italic);
                if (RecordLength > max_length)
                {
                    //if there is no suitable waypoint with line size still exceeding max then insert hard break
                    if (last == 0 || output.Length <= last + 1 + extraNewLine)
                    {
                        output += '\n';
                    }
                    //if a comma preceded a suitable waypoint, break before the comma
                    else if (ch == ',' && lastbreakcheck != 0)
                    {
                        output = output.Insert(lastbreakcheck + extraNewLine, "\n");
                    }
                    else
                    {
                        //break at last found suitable waypoint
                        output = output.Insert(last + extraNewLine, "\n");

                    }
                    last = 0;
                    lastbreakcheck = 0;
                    extraNewLine++;
                }
                output += ch;
            }
            // Drops a space directly before or after an inserted line break, within the bounds the
            // two index checks allow, so wrapped lines do not start or end with a space.
            string noSpaces = "";
            for (int i = 0; i < output.Length; ++i)
            {
                char ch = output[i];
                if (ch == ' ')
                {
                    bool nospace = false;
                    if (i + 1 < output.Length - 1)
                    {
                        if (output[i + 1] == '\n') nospace = true;
                    }
                    if (i - 1 > 0 && output.Length >= 1)
                    {
                        if (output[i - 1] == '\n') nospace = true;
                    }
                    if (!nospace)
                    {
                        noSpaces += ch;
                    }
                }
                else noSpaces += ch;
            }
            return noSpaces;
        }

        /// <summary>
        /// Measures text by building a throwaway text node at the origin and taking its X extent.
        /// The fitting routines call it once per character, and each call also updates the active
        /// text settings.
        /// </summary>
        internal double GetCADWidth(string text, double font_size, string font_name, bool bold, bool italic)
        {
            var textnode = CreateTextNode(0, 0, text, font_size, font_name, bold, italic);
            var range = textnode.Range;
            return Math.Abs(range.High.X - range.Low.X);
        }
    }

}

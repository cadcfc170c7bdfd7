/*
 * Builds the drainage quantity workbook as fixed-size sheets named Drainage_1, Drainage_2 and so
 * on. Each sheet has three header rows, up to 26 structures as row pairs in rows 4 to 55, and a
 * per-sheet SUM row at 56. ExportDrainage walks the found structures and puts each quantity in the
 * column that GetLocations maps its key to, opening a new sheet when rows are full. FinishSheet
 * runs AddBlankCells, AddMergeCells and SetColumnWidths in that order, because merging needs every
 * header cell present and width spreading needs the merges. Only the last sheet gets a row 57
 * summing all sheets.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;

namespace PelteNia
{
	internal static partial class ExcelGeneration
	{
		// Export the drainage summary sheets
		public static void ExportDrainage(string excelPath) {
			// The catch rethrows, so a failure here, such as a key missing from the locations map,
			// reaches the caller; the using block still disposes the document.
			try {
				using (SpreadsheetDocument excelFile = SpreadsheetDocument.Create(excelPath, SpreadsheetDocumentType.Workbook)) {
					WorkbookPart workbookPart = excelFile.AddWorkbookPart();
					workbookPart.Workbook = new Workbook();
					Workbook workbook = workbookPart.Workbook;

					SharedStringTablePart sstp = workbookPart.AddNewPart<SharedStringTablePart>();
					SharedStringTable sst = new SharedStringTable();
					sstp.SharedStringTable = sst;

					WorkbookStylesPart wbsp = workbookPart.AddNewPart<WorkbookStylesPart>();
					// The markup-compatibility attribute and the four namespace declarations must
					// agree: each prefix listed as ignorable is declared just below.
					Stylesheet workbookstylesheet = new Stylesheet() { MCAttributes = new MarkupCompatibilityAttributes() { Ignorable = "x14ac x16r2 xr" } };
					wbsp.Stylesheet = workbookstylesheet;
					workbookstylesheet.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006");
					workbookstylesheet.AddNamespaceDeclaration("x14ac", "http://schemas.microsoft.com/office/spreadsheetml/2009/9/ac");
					workbookstylesheet.AddNamespaceDeclaration("x16r2", "http://schemas.microsoft.com/office/spreadsheetml/2015/02/main");
					workbookstylesheet.AddNamespaceDeclaration("xr", "http://schemas.microsoft.com/office/spreadsheetml/2014/revision");

					Sheets sheets = workbook.AppendChild(new Sheets());

					// Font 0 is the regular face and font 1 the bold one; the cell formats below
					// refer to them by these positions.
					Fonts fonts = new Fonts() { Count = (UInt32Value)1U, KnownFonts = true };
					workbookstylesheet.Append(fonts);
					Font font = new Font();
					fonts.Append(font);
					font.FontName = new FontName() { Val = "PELTELIN Mono Bold" };
					font.FontSize = new FontSize() { Val = 9 };

					font = new Font();
					fonts.Append(font);
					font.FontName = new FontName() { Val = "PELTELIN Mono Bold" };
					font.FontSize = new FontSize() { Val = 9 };
					font.Bold = new Bold();

					Fills fills = new Fills() { Count = (UInt32Value)1U };
					workbookstylesheet.Append(fills);
					Fill fill;
					fill = new Fill();
					fills.Append(fill);

					// Border 0 is empty and border 1 is thin on all four sides; every format
					// except 0 uses border 1.
					Borders borders = new Borders() { Count = (UInt32Value)1U };
					workbookstylesheet.Append(borders);
					Border border;
					border = new Border();
					borders.Append(border);
					border = new Border();
					borders.Append(border);
					border.TopBorder = new TopBorder() { Style = BorderStyleValues.Thin };
					border.LeftBorder = new LeftBorder() { Style = BorderStyleValues.Thin };
					border.RightBorder = new RightBorder() { Style = BorderStyleValues.Thin };
					border.BottomBorder = new BottomBorder() { Style = BorderStyleValues.Thin };

					// Style indices used by the Insert helpers map to these formats by position: 0
					// default, 1 bold boxed, 2 bold boxed and vertically centred (headers), 3 bold
					// boxed with text rotated 90 degrees (A1 and F1), 4 regular boxed (data,
					// blanks and formulas).
					CellFormats cellFormats = new CellFormats() { Count = (UInt32Value)1U };
					workbookstylesheet.Append(cellFormats);
					CellFormat cellFormat;
					cellFormat = new CellFormat();
					cellFormats.Append(cellFormat);
					cellFormat.NumberFormatId = 0;
					cellFormat.FontId = 0;
					cellFormat.FillId = 0;
					cellFormat.BorderId = 0;

					cellFormat = new CellFormat();
					cellFormats.Append(cellFormat);
					cellFormat.NumberFormatId = 0;
					cellFormat.FontId = 1;
					cellFormat.FillId = 0;
					cellFormat.BorderId = 1;

					cellFormat = new CellFormat();
					cellFormats.Append(cellFormat);
					cellFormat.NumberFormatId = 0;
					cellFormat.FontId = 1;
					cellFormat.FillId = 0;
					cellFormat.BorderId = 1;
					cellFormat.Alignment = new Alignment() { Vertical = VerticalAlignmentValues.Center };

					cellFormat = new CellFormat();
					cellFormats.Append(cellFormat);
					cellFormat.NumberFormatId = 0;
					cellFormat.FontId = 1;
					cellFormat.FillId = 0;
					cellFormat.BorderId = 1;
					cellFormat.Alignment = new Alignment() { TextRotation = (UInt32Value)90U };

					cellFormat = new CellFormat();
					cellFormats.Append(cellFormat);
					cellFormat.NumberFormatId = 0;
					cellFormat.FontId = 0;
					cellFormat.FillId = 0;
					cellFormat.BorderId = 1;

					// Column layout
					Dictionary<string, string> locations = GetLocations();
					// REMARKS is the right-most column, and stopCol is the one past it, so loops
					// written as curCol != stopCol include the remarks column.
					string lastCol = locations["remarks"];
					string stopCol = GetNextColumn(lastCol);

					WorksheetPart wsp = null;
					SheetData sd = null;
					Columns columns = null;
					Row row = null;
					// rowCount is the next sheet row to write; sheetId is the number the next
					// sheet will get, so after the loop it is one past the last sheet.
					uint rowCount = 1U;
					uint sheetId = 1U;

					// First sheet
					wsp = workbookPart.AddNewPart<WorksheetPart>();
					wsp.Worksheet = new Worksheet();
					columns = new Columns();
					wsp.Worksheet.Append(columns);
					sd = new SheetData();
					wsp.Worksheet.Append(sd);
					// The Drainage_N names matter: AddTotalsRow builds cross-sheet references from
					// the same pattern.
					Sheet sheet = new Sheet() { Id = workbookPart.GetIdOfPart(wsp), SheetId = sheetId, Name = "Drainage_" + sheetId };
					sheets.Append(sheet);
					AddHeaders(locations, sd, sst);
					sheetId++;
					// Rows 1 to 3 hold the headers written by AddHeaders, so data starts at row 4.
					rowCount = 4U;

					// Structures with found false have no catalog column and are reported only by
					// the analysis export.
					foreach (StructureItem si in App.structureItems.Where(a => a.found)) {
						// Only pipes that start at this structure are counted here, so each pipe
						// length is entered once, at its upstream structure.
						List<PipeItem> pipes = App.pipeItems.Where(a => a.structureStartName == si.name).ToList();
						string description = si.description;

						// Diameter of the outgoing pipe, else of the incoming one
						double diameter = 0.0;
						// The diameter comes from the first outgoing pipe; a structure with none,
						// such as an outlet, uses the first pipe ending at it, and with neither it
						// stays 0.
						if (pipes.Count > 0) {
							diameter = pipes[0].diameter;
						} else {
							PipeItem endPipe = App.pipeItems.FirstOrDefault(a => a.structureEndName == si.name);
							if (endPipe != null) {
								diameter = endPipe.diameter;
							}
						}

						// Proposed row
						row = new Row() { RowIndex = rowCount };
						sd.Append(row);
						// Each structure takes two rows: this P row carries the quantities, and
						// the F row after it is left blank and boxed.
						InsertCellString("A" + rowCount, "P", row, 4, sst);
						InsertCellString("B" + rowCount, si.name, row, 4, sst);
						InsertCellString("C" + rowCount, si.station, row, 4, sst);
						InsertCellString("D" + rowCount, (si.side) ? "RT" : "LT", row, 4, sst);
						// Barrels is written through the string overload, so its text goes into a
						// Number cell unchanged.
						if (si.barrels != string.Empty) {
							InsertCellNumber("F" + rowCount, si.barrels, row);
						}

						// Sum pipe lengths by diameter column
						Dictionary<string, int> pipeLengths = new Dictionary<string, int>();
						// Lengths are summed per target cell, so two 18-inch round pipes of 40 and
						// 60 leaving one structure give a single value of 100.
						foreach (PipeItem pi in pipes) {
							string key = (pi.isRound) ? "roundDiameter" : "otherDiameter";
							key = key + pi.diameter;
							// The key is built in steps: a round pipe of diameter 18 gives
							// roundDiameter18, its column letter, then the row, for example H7.
							key = locations[key] + rowCount;
							if (pipeLengths.ContainsKey(key)) {
								pipeLengths[key] += pi.length;
							} else {
								pipeLengths.Add(key, pi.length);
							}
							// One ", PIPE" is appended per outgoing pipe, so two pipes give the
							// description plus ", PIPE, PIPE".
							description += ", PIPE";
						}
						foreach (KeyValuePair<string, int> kv in pipeLengths) {
							InsertCellNumber(kv.Key, kv.Value, row);
						}

						// Non-end structures get a count of 1 in the deepest catalog level they
						// have: header, header|secondary, or header|secondary|tertiary.
						if (!si.end) {
							if (si.secondary == string.Empty) {
								InsertCellNumber(locations[si.header] + rowCount, 1, row);
							} else if (si.tertiary == string.Empty) {
								InsertCellNumber(locations[si.header + "|" + si.secondary] + rowCount, 1, row);
							} else {
								InsertCellNumber(locations[si.header + "|" + si.secondary + "|" + si.tertiary] + rowCount, 1, row);
							}
						} else {
							// End structures are counted in the column for their category and pipe
							// diameter, so the diameter picked above must match one of
							// App.pipeDiameters.
							InsertCellNumber(locations[si.header + "|" + diameter] + rowCount, 1, row);
							// Each optional quantity is written only when both its type name and a
							// non-zero amount exist; the type name is looked up as a locations
							// key.
							if (si.cyType != string.Empty && si.cy != 0.0) {
								InsertCellNumber(locations[si.cyType] + rowCount, si.cy, row);
							}
							if (si.syType != string.Empty && si.sy != 0.0) {
								InsertCellNumber(locations[si.syType] + rowCount, si.sy, row);
							}
							if (si.lbType != string.Empty && si.lb != 0.0) {
								InsertCellNumber(locations[si.lbType] + rowCount, si.lb, row);
							}
						}

						InsertCellString("E" + rowCount, description, row, 4, sst);
						// The alignment text goes in the remarks column.
						InsertCellString(lastCol + rowCount, si.alignment, row, 4, sst);
						rowCount++;

						// Final row
						row = new Row() { RowIndex = rowCount };
						sd.Append(row);
						InsertCellString("A" + rowCount, "F", row, 4, sst);
						// Every column from B to remarks is filled with an empty boxed cell so the
						// F row shows a complete grid.
						for (string curCol = "B"; curCol != lastCol; curCol = GetNextColumn(curCol)) {
							InsertCellString(curCol + rowCount, string.Empty, row, 4, sst);
						}
						InsertCellString(lastCol + rowCount, string.Empty, row, 4, sst);
						rowCount++;

						// Sheet is full
						if (rowCount > 54U) {
							FinishSheet(lastCol, stopCol, columns, sd, wsp, sst);

							wsp = workbookPart.AddNewPart<WorksheetPart>();
							wsp.Worksheet = new Worksheet();
							columns = new Columns();
							wsp.Worksheet.Append(columns);
							sd = new SheetData();
							wsp.Worksheet.Append(sd);
							// A new sheet is opened as soon as one fills, even if no structures
							// remain, in which case the last sheet has only headers and blank
							// rows.
							sheets.Append(new Sheet() { Id = workbookPart.GetIdOfPart(wsp), SheetId = sheetId, Name = "Drainage_" + sheetId });
							AddHeaders(locations, sd, sst);
							sheetId++;
							rowCount = 4U;
						}
					}

					// After the loop rowCount is at most 54, so the remaining data rows up to 55
					// are filled with blanks before the sheet is finished.
					AddBlankRows(lastCol, rowCount, sd, sst);
					FinishSheet(lastCol, stopCol, columns, sd, wsp, sst);
					rowCount++;
					// Totals are added only to the sheet that was open last, and sheetId, one past
					// its number, tells AddTotalsRow how many earlier sheets to include.
					AddTotalsRow(lastCol, sheetId, sd, wsp, sst);

					workbook.Save();
				}
			} catch { throw; }
		}

		// Fill the gaps in the rows with empty cells
		private static void AddBlankCells(string stopCol, uint rowIndex, WorksheetPart wsp, SharedStringTable sst) {
			// The cached empty-string index must be set before InsertEmptyCellString runs, since
			// those cells take their value from it.
			SetEmptyIndex(sst);

			for (uint curRow = 1U; curRow <= rowIndex; curRow++) {
				// First throws if a row is missing, so rows 1 to rowIndex must all exist; the
				// header, data or blank, and summary rows provide them.
				Row rowCur = wsp.Worksheet.GetFirstChild<SheetData>().Elements<Row>().First(a => a.RowIndex == curRow);

				Cell firstCell = rowCur.Elements<Cell>().FirstOrDefault(a => (string)a.CellReference == "A" + curRow.ToString());
				if (firstCell == null) {
					firstCell = InsertEmptyCellString("A" + curRow.ToString(), rowCur, 4U, sst);
				}

				// firstCell always tracks the cell left of curCol, so each new blank is inserted
				// right after it and the row stays in column order.
				for(string curCol = "B"; curCol != stopCol; curCol = GetNextColumn(curCol)) {
					Cell cell = rowCur.Elements<Cell>().FirstOrDefault(a => (string)a.CellReference == curCol + curRow.ToString());
					if (cell != null) {
						firstCell = cell;
					} else {
						firstCell = InsertEmptyCellString(curCol + curRow.ToString(), rowCur, firstCell, 4U, sst);
					}
				}
			}
		}

		// Add merged cell in a width adjusted space
		private static void AddMergeCells(string lastCol, uint lastRow, MergeCells mergeCells, WorksheetPart wsp, SharedStringTable sst) {
			// Finds rectangles of header cells to merge in rows 1 to 3. Each non-taken cell is
			// extended right over blank cells, then down while the whole span below is blank. For
			// example, QUANTITY in A1 cannot grow right because B1 holds text, but A2 and A3 are
			// blank, so A1:A3 is merged. Any exception stops it silently, leaving the merges added
			// so far.
			try {
				// Keep track of 'taken' cells
				List<string> cellTaken = new List<string>();

				// Loop through first 3 rows
				for (int startRow = 1; startRow <= 3; startRow++) {
					Row rowCur = wsp.Worksheet.GetFirstChild<SheetData>().Elements<Row>().First(a => a.RowIndex == startRow);
					for (string startCol = "A"; startCol != lastCol; startCol = GetNextColumn(startCol)) {
						// A taken cell already belongs to an earlier rectangle and cannot start or
						// join another.
						if (cellTaken.Contains(startCol + startRow.ToString())) continue;

						Cell firstCell = rowCur.Elements<Cell>().First(a => (string)a.CellReference == startCol + startRow.ToString());

						// Find and fix width
						string stopCol = startCol;

						// Step through cells to the right
						for (string curCol = GetNextColumn(startCol); curCol != lastCol; curCol = GetNextColumn(curCol)) {
							if (cellTaken.Contains(curCol + startRow.ToString())) {
								break;
							}

							Cell curCell = rowCur.Elements<Cell>().First(a => (string)a.CellReference == curCol + startRow.ToString());
							// Only shared-string cells whose text is empty count as blank;
							// numbers, formulas or text end the span.
							if (curCell.DataType != CellValues.SharedString || sst.ElementAt(int.Parse(curCell.InnerText)).InnerText != string.Empty) {
								break;
							}

							// If below the first row and the cell in the first row is not blank then break
							if (startRow >= 2) {
								Cell nextCell = wsp.Worksheet.GetFirstChild<SheetData>().Elements<Row>().First(a => a.RowIndex == 1).Elements<Cell>().First(a => (string)a.CellReference == curCol + "1");
								// A label in a higher header row starts a new group there, so a
								// lower row's span must not cross it.
								if (nextCell.DataType != CellValues.SharedString || sst.ElementAt(int.Parse(nextCell.InnerText)).InnerText != string.Empty) {
									break;
								}
							}

							// If the third row and the cell in the second row is not blank then break
							if (startRow == 3) {
								Cell nextCell = wsp.Worksheet.GetFirstChild<SheetData>().Elements<Row>().First(a => a.RowIndex == 2).Elements<Cell>().First(a => (string)a.CellReference == curCol + "2");
								if (nextCell.DataType != CellValues.SharedString || sst.ElementAt(int.Parse(nextCell.InnerText)).InnerText != string.Empty) {
									break;
								}
							}

							cellTaken.Add(curCol + startRow.ToString());
							stopCol = curCol;
						}

						int stopRow = startRow;

						// Step through col to the bottom
						string nextCol = GetNextColumn(stopCol);
						// A row below is taken only if every cell across startCol to stopCol is
						// blank and untaken; otherwise vertical growth stops.
						for (int curRow = startRow + 1; curRow <= 3; curRow++) {
							bool vertExtends = false;
							List<string> newCells = new List<string>();
							for (string curCol = startCol; curCol != nextCol; curCol = GetNextColumn(curCol)) {
								if (cellTaken.Contains(curCol + curRow.ToString())) {
									vertExtends = false;
									break;
								}

								Cell curCell = wsp.Worksheet.GetFirstChild<SheetData>().Elements<Row>().First(a => a.RowIndex == curRow).Elements<Cell>().First(a => (string)a.CellReference == curCol + curRow.ToString());
								if (curCell.DataType != CellValues.SharedString || sst.ElementAt(int.Parse(curCell.InnerText)).InnerText != string.Empty) {
									vertExtends = false;
									break;
								}

								newCells.Add(curCol + curRow.ToString());
								vertExtends = true;
							}

							// Doesn't fit vertically
							if (vertExtends == false) {
								break;
							}

							// Cell can take more cells
							foreach (string s in newCells) {
								cellTaken.Add(s);
							}

							stopRow = curRow;
						}

						// Cells to combine so add it
						if (startCol != stopCol || startRow != stopRow) {
							// Single cells are not merged; only spans covering more than one cell
							// get a MergeCell.
							mergeCells.Append(new MergeCell() { Reference = startCol + startRow.ToString() + ":" + stopCol + stopRow.ToString() });
						}
					}
				}

				// Last column
				mergeCells.Append(new MergeCell() { Reference = lastCol + "1:" + lastCol + "3" });
				// Last row
				mergeCells.Append(new MergeCell() { Reference = "A" + lastRow.ToString() + ":F" + lastRow.ToString() });
			} catch { }
		}

		/// <summary>
		/// Sets widths for columns A to remarks in three passes: data widths measured from row 4
		/// down with fixed minimums for A to F, then header labels that are not merged, then merged
		/// labels whose total width is shared over their columns. It needs the merges from
		/// AddMergeCells, and any exception leaves the widths unset.
		/// </summary>
		private static void SetColumnWidths(string lastCol, string stopCol, Columns columns, MergeCells mergeCells, WorksheetPart wsp, SharedStringTable sst) {
			try {
				// Measuring starts at row 4 so header text is left to the passes below; this call
				// also adds one Column element per column to columns.
				List<double> widths = GetColumnWidths("A", lastCol, 4, columns, mergeCells, wsp, sst);

				// Minimum widths for the fixed columns A to F, in the order QUANTITY, STR. NO.,
				// STATION, SIDE, DESCRIPTION, BARRELS.
				if (widths[0] < 3) widths[0] = 3;
				if (widths[1] < 10) widths[1] = 10;
				if (widths[2] < 9) widths[2] = 9;
				if (widths[3] < 6) widths[3] = 6;
				if (widths[4] < 13) widths[4] = 13;
				if (widths[5] < 3) widths[5] = 3;

				// Header cells that are not merged
				int iCol = 6;
				for (string curCol = "G"; curCol != stopCol; curCol = GetNextColumn(curCol)) {
					for (int curRow = 1; curRow <= 3; curRow++) {
						Cell cellCur = wsp.Worksheet.GetFirstChild<SheetData>().Elements<Row>().First(a => a.RowIndex == curRow).Elements<Cell>().First(a => (string)a.CellReference == curCol + curRow.ToString() );
						string value = sst.ElementAt(int.Parse(cellCur.InnerText)).InnerText;

						if (value == string.Empty) continue;

						// A label needs its character count plus 2, so a 6-character label needs
						// 8; the column only grows, never shrinks.
						double newWidth = value.Length + 2;
						// The pass above handles only header cells that do not start a merge.
						if (!mergeCells.Elements<MergeCell>().Any(a => a.Reference.Value.StartsWith(curCol + curRow.ToString()))) {
							double oldWidth = widths[iCol];
							if (oldWidth <= newWidth) {
								widths[iCol] += newWidth - oldWidth;
							}
						}
					}

					iCol++;
				}

				// Merged header cells
				iCol = 6;
				for (string curCol = "G"; curCol != stopCol; curCol = GetNextColumn(curCol)) {
					for (int curRow = 1; curRow <= 3; curRow++) {
						Cell cellCur = wsp.Worksheet.GetFirstChild<SheetData>().Elements<Row>().First(a => a.RowIndex == curRow).Elements<Cell>().First(a => (string)a.CellReference == curCol + curRow.ToString() );
						string value = sst.ElementAt(int.Parse(cellCur.InnerText)).InnerText;

						if (value == string.Empty) continue;

						double newWidth = value.Length + 2;
						if (mergeCells.Elements<MergeCell>().Any(a => a.Reference.Value.StartsWith(curCol + curRow.ToString()))) {
							MergeCell mergeCell = mergeCells.Elements<MergeCell>().First(a => a.Reference.Value.StartsWith(curCol + curRow.ToString()));
							// The end cell is read from the merge reference and its digits
							// stripped, then moved one column on as a loop bound: G1:J1 gives J,
							// then K.
							string stopCell = mergeCell.Reference.Value.Substring(mergeCell.Reference.Value.IndexOf(':') + 1);
							stopCell = stopCell.Substring(0, stopCell.IndexOfAny("0123456789".ToCharArray()));
							stopCell = GetNextColumn(stopCell);
							
							double oldWidth = 0.0;

							int startIndex = iCol;
							for (string tCol = curCol; tCol != stopCell; tCol = GetNextColumn(tCol)) {
								oldWidth += widths[startIndex];
								startIndex++;
							}

							// Extra width is spread evenly: a 4-column span totalling 20 with a
							// 28-character label needs 30, so each column gains 2.5.
							if (oldWidth <= newWidth) {
								int len = startIndex - iCol;
								startIndex = iCol;
								for (string tCol = curCol; tCol != stopCell; tCol = GetNextColumn(tCol)) {
									widths[startIndex] += ((newWidth - oldWidth) / len);
									startIndex++;
								}
							}
						}
					}

					iCol++;
				}

				foreach (Column colExcel in columns) {
					// Column Min is 1 for A, so Min - 1 is the matching position in widths.
					colExcel.Width = widths[int.Parse(colExcel.Min) - 1];
				}
			} catch { }
		}

		// Add headers for the drainage export
		private static void AddHeaders(Dictionary<string, string> locations, SheetData sd, SharedStringTable sst) {
			try {
				// Row 1 holds group labels, row 2 sub-group labels and row 3 the leaf labels; each
				// label is written at the first column of its group and AddMergeCells widens it
				// later.
				Row headerRow = new Row() { RowIndex = (UInt32Value)1U };
				sd.Append(headerRow);
				headerRow.Height = 20;								// Height of the row
				headerRow.CustomHeight = true;
				// QUANTITY and BARRELS use the rotated style 3; the other labels use the centred
				// style 2.
				InsertCellString("A1", "QUANTITY", headerRow, 3, sst);
				InsertCellString("B1", "STR. NO.", headerRow, 2, sst);
				InsertCellString("C1", "STATION", headerRow, 2, sst);
				InsertCellString("D1", "SIDE", headerRow, 2, sst);
				InsertCellString("E1", "DESCRIPTION", headerRow, 2, sst);
				InsertCellString("F1", "BARRELS", headerRow, 3, sst);
				// The diameter label shares column G with the first round-diameter column, so it
				// heads both the ROUND and OTHER groups.
				InsertCellString(locations["diameter"] + "1", "STORM AND CROSS DRAIN OPTIONAL TYPE", headerRow, 2, sst);

				foreach (CatalogCategoryItem item in App.catalogCategoryItems.Where(a => a.end == false)) {
					InsertCellString(locations[item.header] + "1", item.header, headerRow, 2, sst);
				}

				foreach (CatalogCategoryItem item in App.catalogCategoryItems.Where(a => a.end == true)) {
					InsertCellString(locations[item.header] + "1", item.header, headerRow, 2, sst);
				}

				InsertCellString(locations["sod"] + "1", "SODDING", headerRow, 2, sst);
				InsertCellString(locations["concrete1"] + "1", "CLASS I CONCRETE", headerRow, 2, sst);
				InsertCellString(locations["concrete2"] + "1", "CLASS II CONCRETE", headerRow, 2, sst);
				InsertCellString(locations["steel"] + "1", "REINFORCING STEEL", headerRow, 2, sst);
				InsertCellString(locations["riprap"] + "1", "RIPRAP", headerRow, 2, sst);
				InsertCellString(locations["remarks"] + "1", "REMARKS", headerRow, 2, sst);

				headerRow = new Row() { RowIndex = (UInt32Value)2U };
				sd.Append(headerRow);
				headerRow.Height = 20;								// Height of the row
				headerRow.CustomHeight = true;
				InsertCellString(locations["roundDiameter"] + "2", "ROUND", headerRow, 2, sst);
				InsertCellString(locations["otherDiameter"] + "2", "OTHER", headerRow, 2, sst);
				foreach (CatalogCategoryItem item in App.catalogCategoryItems.Where(a => a.end == false)) {
					foreach (CatalogFilterSecondary sec in item.catalogFilterSecondary) {
						InsertCellString(locations[item.header + "|" + sec.header] + "2", sec.header, headerRow, 2, sst);
					}
				}

				headerRow = new Row() { RowIndex = (UInt32Value)3U };
				sd.Append(headerRow);
				headerRow.Height = 20;								// Height of the row
				headerRow.CustomHeight = true;
				// Both prefixes are 13 characters, so Substring(13) leaves the diameter, such as
				// 18 from roundDiameter18; the length test skips the bare group keys.
				foreach (var s in locations.Where ( a => a.Key.Contains("roundDiameter") && a.Key.Length > 13) ) {
					string val = s.Key.Substring(13);
					InsertCellString(locations[s.Key] + "3", val + "\"", headerRow, 2, sst);
				}
				foreach (var s in locations.Where(a => a.Key.Contains("otherDiameter") && a.Key.Length > 13)) {
					string val = s.Key.Substring(13);
					InsertCellString(locations[s.Key] + "3", val + "\"", headerRow, 2, sst);
				}

				foreach (CatalogCategoryItem item in App.catalogCategoryItems.Where(a => a.end == false)) {
					foreach (CatalogFilterSecondary sec in item.catalogFilterSecondary) {
						foreach (CatalogFilterTertiary tert in sec.catalogFilterTertiary) {
							InsertCellString(locations[item.header + "|" + sec.header + "|" + tert.header] + "3", tert.header, headerRow, 2, sst);
						}
					}
				}

				foreach (CatalogCategoryItem item in App.catalogCategoryItems.Where(a => a.end == true)) {
					// End categories get one leaf label per pipe diameter, matching the columns
					// GetLocations gave them.
					foreach (string v in App.pipeDiameters) {
						InsertCellString(locations[item.header + "|" + v] + "3", v + "\"", headerRow, 2, sst);
					}
				}

				// The unit labels go in row 3 under the fixed quantity columns.
				InsertCellString(locations["sod"] + "3", "SY", headerRow, 2, sst);
				InsertCellString(locations["concrete1"] + "3", "CY", headerRow, 2, sst);
				InsertCellString(locations["concrete2"] + "3", "CY", headerRow, 2, sst);
				InsertCellString(locations["steel"] + "3", "LBS", headerRow, 2, sst);
				InsertCellString(locations["riprap"] + "3", "SY", headerRow, 2, sst);
			} catch { }
		}

		// Add the totals row and finish sheet off with column widths and merged cells
		private static void FinishSheet(string lastCol, string stopCol, Columns columns, SheetData sd, WorksheetPart wsp, SharedStringTable sst) {
			try {
				// Row 56 is the per-sheet summary, directly below data rows 4 to 55.
				Row rowLastSheet = new Row() { RowIndex = (UInt32Value)56U };
				sd.Append(rowLastSheet);
				InsertCellString("A56", "SHEET SUMMARY", rowLastSheet, 4, sst);

				// Totals start at F, so barrels are summed per sheet along with every quantity
				// column up to, but not including, remarks.
				for (string tCol = "F"; tCol != lastCol; tCol = GetNextColumn(tCol)) {
					InsertCellFormula(tCol + "56", "=SUM(" + tCol + "4:" + tCol + "55)", rowLastSheet);
				}
				// Blank cells must be added first so every cell in rows 1 to 56 exists for the
				// merge and width passes that look them up with First.
				AddBlankCells(stopCol, 56, wsp, sst);

				MergeCells mergeCells = new MergeCells();
				wsp.Worksheet.Append(mergeCells);
				// The summary label in A56 is merged across A to F by the call below.
				AddMergeCells(lastCol, 56, mergeCells, wsp, sst);

				// Widths are set after merging because merged header cells are measured
				// differently from single ones.
				SetColumnWidths(lastCol, stopCol, columns, mergeCells, wsp, sst);
			} catch { }
		}

		// Add totals rows and set autofit of rows/cols as merged cells and wide columns as well
		private static void AddTotalsRow(string lastCol, uint sheetId, SheetData sd, WorksheetPart wsp, SharedStringTable sst) {
			try {
				// Row 57 exists only on the last sheet and is added after FinishSheet, so its
				// blanks and merge are written here.
				Row rowLastSheet = new Row() { RowIndex = (UInt32Value)57U };
				sd.Append(rowLastSheet);
				InsertCellString("A57", "FINAL SUMMARY", rowLastSheet, 4, sst);
				InsertCellString("B57", string.Empty, rowLastSheet, 4, sst);
				InsertCellString("C57", string.Empty, rowLastSheet, 4, sst);
				InsertCellString("D57", string.Empty, rowLastSheet, 4, sst);
				InsertCellString("E57", string.Empty, rowLastSheet, 4, sst);
				InsertCellString("F57", string.Empty, rowLastSheet, 4, sst);
				// This reuses the MergeCells that FinishSheet appended.
				MergeCells mc = wsp.Worksheet.Elements<MergeCells>().First();
				mc.Append(new MergeCell() { Reference = "A57:F57" });
				for (string tCol = "G"; tCol != lastCol; tCol = GetNextColumn(tCol)) {
					string formula = "=SUM(";
					// Earlier sheets are referenced by name and the current one without a prefix:
					// with sheetId 4 after three sheets, column G gives =SUM(Drainage_1!G4:G55,
					// Drainage_2!G4:G55, G4:G55).
					for (int i = 1; i < sheetId - 1; i++) {
						formula += "Drainage_" + i.ToString() + "!" + tCol + "4:" + tCol + "55, ";
					}
					formula += tCol + "4:" + tCol + "55)";
					InsertCellFormula(tCol + "57", formula, rowLastSheet);
				}
				// The remarks cell on row 57 is left blank but boxed.
				InsertCellString(lastCol + "57", string.Empty, rowLastSheet, 4, sst);				
			} catch { }
		}

		// Add rows for structures
		private static void AddBlankRows(string lastCol, uint startRow, SheetData sd, SharedStringTable sst) {
			try {
				// Fills rows from startRow to 55 with boxed empty cells for every column A to
				// remarks; with a startRow above 55 nothing is added.
				for (uint curRow = startRow; curRow <= 55; curRow++) {
					Row row = new Row() { RowIndex = curRow };
					sd.Append(row);
					for (string curCol = "A"; curCol != lastCol; curCol = GetNextColumn(curCol)) {
						InsertCellString(curCol + curRow, string.Empty, row, 4, sst);
					}
					InsertCellString(lastCol + curRow, string.Empty, row, 4, sst);
				}
			} catch { }
		}
	}
}

/*
 * Writes the analysis workbook with three sheets, Structures, Pipes and Issues, and holds the
 * shared cell helpers the drainage export also uses. Values go in as shared-string, number or
 * formula cells through InsertCell, which keeps each row's cells in column order. GetLocations and
 * GetNextColumn decide where each quantity column sits, and GetColumnWidths measures cell text to
 * size columns. The emptyIndex field holds state across calls: SetEmptyIndex must run before
 * InsertEmptyCellString, whose cells take their value from it.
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
		/// <summary>
		/// Holds one line of the Issues sheet: the issue kind, the affected pipe or structure name,
		/// and a fixed explanation.
		/// </summary>
		public class IssueRow {
			public string Issue { get; set; }
			public string Item { get; set; }
			public string Description { get; set; }
		}

		/// <summary>
		/// Builds the three sheets in order, each with a bold header row at 1, data from row 2, and
		/// widths measured over all rows. Any exception is caught and discarded here, so the caller
		/// gets no error.
		/// </summary>
		public static void ExportAnalysis(string excelPath) {
			try {
				using (SpreadsheetDocument excelFile = SpreadsheetDocument.Create(excelPath, SpreadsheetDocumentType.Workbook)) {
					WorkbookPart workbookPart = excelFile.AddWorkbookPart();
					workbookPart.Workbook = new Workbook();
					Workbook workbook = workbookPart.Workbook;

					SharedStringTablePart sstp = workbookPart.AddNewPart<SharedStringTablePart>();
					SharedStringTable sst = new SharedStringTable();
					sstp.SharedStringTable = sst;

					WorksheetPart wsp = workbookPart.AddNewPart<WorksheetPart>();
					wsp.Worksheet = new Worksheet();

					WorkbookStylesPart wbsp = workbookPart.AddNewPart<WorkbookStylesPart>();
					Stylesheet workbookstylesheet = new Stylesheet() { MCAttributes = new MarkupCompatibilityAttributes() { Ignorable = "x14ac x16r2 xr" } };
					wbsp.Stylesheet = workbookstylesheet;
					workbookstylesheet.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006");
					workbookstylesheet.AddNamespaceDeclaration("x14ac", "http://schemas.microsoft.com/office/spreadsheetml/2009/9/ac");
					workbookstylesheet.AddNamespaceDeclaration("x16r2", "http://schemas.microsoft.com/office/spreadsheetml/2015/02/main");
					workbookstylesheet.AddNamespaceDeclaration("xr", "http://schemas.microsoft.com/office/spreadsheetml/2014/revision");

					Columns columns = new Columns();
					wsp.Worksheet.Append(columns);
					SheetData sd = new SheetData();
					wsp.Worksheet.Append(sd);

					// The same font, border and cell format layout as the drainage export, with a
					// regular and bold face at positions 0 and 1, so style index 2 means header
					// and 4 means data.
					Fonts fonts = new Fonts() { Count = (UInt32Value)1U, KnownFonts = true };
					workbookstylesheet.Append(fonts);
					Font font = new Font();
					fonts.Append(font);
					font.FontName = new FontName() { Val = "Arial" };
					font.FontSize = new FontSize() { Val = 9 };

					font = new Font();
					fonts.Append(font);
					font.FontName = new FontName() { Val = "Arial" };
					font.FontSize = new FontSize() { Val = 9 };
					font.Bold = new Bold();

					Fills fills = new Fills() { Count = (UInt32Value)1U };
					workbookstylesheet.Append(fills);
					Fill fill;
					fill = new Fill();
					fills.Append(fill);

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

					// Cell formats by position: 0 default, 1 bold boxed, 2 bold boxed and centred,
					// 3 bold boxed and rotated, 4 regular boxed.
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

					Sheets sheets = workbook.AppendChild(new Sheets());

					// Structures
					Sheet sheet = new Sheet() { Id = workbookPart.GetIdOfPart(wsp), SheetId = (UInt32Value)1U, Name = "Structures" };
					sheets.Append(sheet);

					Row row;

					// Create Excel header and format it
					row = new Row() { RowIndex = (UInt32Value)1U };
					sd.Append(row);
					row.Height = 20;								// Height of the row
					row.CustomHeight = true;
					InsertCellString("A1", "Name", row, 2, sst);
					InsertCellString("B1", "Station", row, 2, sst);
					InsertCellString("C1", "Side", row, 2, sst);
					InsertCellString("D1", "Part Description", row, 2, sst);
					InsertCellString("E1", "Part Size Name", row, 2, sst);

					// Create Excel data
					row = new Row() { RowIndex = (UInt32Value)2U };
					sd.Append(row);
					row.Height = 20;								// Height of the row
					row.CustomHeight = true;
					uint rowCount = 2U;
					foreach (StructureItem si in App.structureItems) {
						// From the second item on, each item gets a new row.
						if (rowCount != 2U) {
							row = new Row() { RowIndex = (UInt32Value)rowCount };
							sd.Append(row);
						}

						InsertCellString("A" + rowCount, si.name, row, 4, sst);
						InsertCellString("B" + rowCount, si.station, row, 4, sst);
						InsertCellString("C" + rowCount, (si.side) ? "Right" : "Left", row, 4, sst);
						InsertCellString("D" + rowCount, si.partDescription, row, 4, sst);
						InsertCellString("E" + rowCount, si.partSizeName, row, 4, sst);

						rowCount++;
					}

					// Set Column Widths
					List<double> widths = GetColumnWidths("A", "E", 1, columns, wsp, sst);
					foreach (Column colExcel in columns) {
						colExcel.Width = widths[int.Parse(colExcel.Min) - 1];
					}

					// Pipes
					wsp = workbookPart.AddNewPart<WorksheetPart>();
					wsp.Worksheet = new Worksheet();
					columns = new Columns();
					wsp.Worksheet.Append(columns);
					sd = new SheetData();
					wsp.Worksheet.Append(sd);
					sheet = new Sheet() { Id = workbookPart.GetIdOfPart(wsp), SheetId = (UInt32Value)2U, Name = "Pipes" };
					sheets.Append(sheet);

					// Create Excel header and format it
					row = new Row() { RowIndex = (UInt32Value)1U };
					sd.Append(row);
					row.Height = 20;                    // Height of the row
					row.CustomHeight = true;
					InsertCellString("A1", "Name", row, 2, sst);
					InsertCellString("B1", "Shape", row, 2, sst);
					InsertCellString("C1", "Diameter", row, 2, sst);
					InsertCellString("D1", "Length", row, 2, sst);
					InsertCellString("E1", "Type", row, 2, sst);

					// Create Excel data
					row = new Row() { RowIndex = (UInt32Value)2U };
					sd.Append(row);
					row.Height = 20;                    // Height of the row
					row.CustomHeight = true;
					rowCount = 2U;
					foreach (PipeItem pi in App.pipeItems) {
						if (rowCount != 2U) {
							row = new Row() { RowIndex = (UInt32Value)rowCount };
							sd.Append(row);
						}

						InsertCellString("A" + rowCount, pi.name, row, 4, sst);
						InsertCellString("B" + rowCount, (pi.isRound) ? "Round" : "Other", row, 4, sst);
						// Diameter and length are written as number cells, the double overload
						// rounding to whole numbers.
						InsertCellNumber("C" + rowCount, pi.diameter, row);
						InsertCellNumber("D" + rowCount, pi.length, row);
						InsertCellString("E" + rowCount, pi.partSizeName, row, 4, sst);

						rowCount++;
					}

					// Set Column Widths
					widths = GetColumnWidths("A", "E", 1, columns, wsp, sst);
					foreach (Column colExcel in columns) {
						colExcel.Width = widths[int.Parse(colExcel.Min) - 1];
					}

					// Issues
					wsp = workbookPart.AddNewPart<WorksheetPart>();
					wsp.Worksheet = new Worksheet();
					columns = new Columns();
					wsp.Worksheet.Append(columns);
					sd = new SheetData();
					wsp.Worksheet.Append(sd);
					sheet = new Sheet() { Id = workbookPart.GetIdOfPart(wsp), SheetId = (UInt32Value)3U, Name = "Issues" };
					sheets.Append(sheet);

					// Create Excel header and format it
					row = new Row() { RowIndex = (UInt32Value)1U };
					sd.Append(row);
					row.Height = 20;                    // Height of the row
					row.CustomHeight = true;
					InsertCellString("A1", "Issue", row, 2, sst);
					InsertCellString("B1", "Item", row, 2, sst);
					InsertCellString("C1", "Description", row, 2, sst);

					// Build rows
					List<IssueRow> issueRows = new List<IssueRow>();
					GetUnattachedPipes(issueRows);
					GetUnattachedStructures(issueRows);
					GetUncatagorizedStructures(issueRows);
					GetDuplicateStructures(issueRows);
					GetDuplicatePipes(issueRows);

					// Create Excel data
					rowCount = 2U;
					foreach (IssueRow ir in issueRows) {
						row = new Row() { RowIndex = (UInt32Value)rowCount };
						sd.Append(row);

						InsertCellString("A" + rowCount, ir.Issue, row, 4, sst);
						InsertCellString("B" + rowCount, ir.Item, row, 4, sst);
						InsertCellString("C" + rowCount, ir.Description, row, 4, sst);

						rowCount++;
					}

					// Set Column Widths
					widths = GetColumnWidths("A", "C", 1, columns, wsp, sst);
					foreach (Column colExcel in columns) {
						colExcel.Width = widths[int.Parse(colExcel.Min) - 1];
					}

					workbook.Save();
				}
			} catch { }
		}

		/// <summary>
		/// A pipe missing both ends gives two rows, start then end.
		/// </summary>
		private static void GetUnattachedPipes(List<IssueRow> issueRows) {
			try {
				foreach (PipeItem pi in App.pipeItems) {
					if (pi.structureStartName == string.Empty) {
						IssueRow iss = new IssueRow();
						iss.Issue = "Missing Start Structure";
						iss.Item = pi.name;
						iss.Description = "The start of the pipe is not attached to a structure.";
						issueRows.Add(iss);
					}
					if (pi.structureEndName == string.Empty) {
						IssueRow iss = new IssueRow();
						iss.Issue = "Missing End Structure";
						iss.Item = pi.name;
						iss.Description = "The end of the pipe is not attached to a structure.";
						issueRows.Add(iss);
					}
				}
			} catch { }
		}

		/// <summary>
		/// A structure is reported when no pipe names it as either its start or end.
		/// </summary>
		private static void GetUnattachedStructures(List<IssueRow> issueRows) {
			try {
				foreach (StructureItem si in App.structureItems) {
					if (!App.pipeItems.Any(a => a.structureStartName == si.name || a.structureEndName == si.name )) {
						IssueRow iss = new IssueRow();
						iss.Issue = "Missing Pipe";
						iss.Item = si.name;
						iss.Description = "The structure is not attached to a pipe.";
						issueRows.Add(iss);
					}
				}
			} catch { }
		}

		/// <summary>
		/// Lists each structure whose found flag is false, one row per structure, duplicates
		/// included.
		/// </summary>
		private static void GetUncatagorizedStructures(List<IssueRow> issueRows) {
			try {
				foreach (StructureItem si in App.structureItems.Where(a => !a.found) ) {
					IssueRow iss = new IssueRow();
					iss.Issue = "Uncatagorized Structure";
					iss.Item = si.name;
					iss.Description = "The structure was not found in the \"Settings.xml\" catagory list.";
					issueRows.Add(iss);
				}
			} catch { }
		}

		/// <summary>
		/// Each name used more than once is listed once, in first-seen order: names A, B, A, A give
		/// a single row for A. The count inside the loop makes this quadratic in the number of
		/// structures.
		/// </summary>
		private static void GetDuplicateStructures(List<IssueRow> issueRows) {
			try {
				List<string> dupStructures = new List<string>();
				foreach (StructureItem si in App.structureItems) {
					if (App.structureItems.Count(a => a.name == si.name) != 1) {
						if(!dupStructures.Contains(si.name)) dupStructures.Add(si.name);
					}
				}
				foreach (string sn in dupStructures) {
					IssueRow iss = new IssueRow();
					iss.Issue = "Duplicate Structure";
					iss.Item = sn;
					iss.Description = "Multiple structures have the same name.";
					issueRows.Add(iss);
				}
			} catch { }
		}

		/// <summary>
		/// Same rule as for structures: one row per pipe name that occurs more than once.
		/// </summary>
		private static void GetDuplicatePipes(List<IssueRow> issueRows) {
			try {
				List<string> dupPipes = new List<string>();
				foreach (PipeItem pi in App.pipeItems) {
					if (App.pipeItems.Count(a => a.name == pi.name) != 1) {
						if (!dupPipes.Contains(pi.name)) dupPipes.Add(pi.name);
					}
				}
				foreach (string sn in dupPipes) {
					IssueRow iss = new IssueRow();
					iss.Issue = "Duplicate Pipe";
					iss.Item = sn;
					iss.Description = "Multiple pipes have the same name.";
					issueRows.Add(iss);
				}
			} catch { }
		}

		/// <summary>
		/// Shared-string index of the empty string, as text, set by SetEmptyIndex and read by both
		/// InsertEmptyCellString overloads; it is shared across sheets of one export.
		/// </summary>
		private static string emptyIndex = string.Empty;

		// Given text and a SharedStringTable, inserts string into Excel sheet, and return the index of the string.
		private static string InsertString(string text, SharedStringTable sst) {
			try {
				// Find the string and return its index 
				int index = 0;					// Keep track of index while stepping through
				// The search is linear and returns the first match, so each distinct text is
				// stored once.
				foreach (SharedStringItem item in sst.Elements<SharedStringItem>()) {
					// If exists return index
					if (item.InnerText == text) {
						// Return the index
						return index.ToString();
					}

					index++;
				}

				// It doesn't exist so add it
				sst.Append(new SharedStringItem(new DocumentFormat.OpenXml.Spreadsheet.Text(text)));
				// When no match is found, index equals the item count, which is the new item's
				// position: a table of 3 items gives "3".
				return index.ToString();
			} catch { }

			// Any exception falls back to index 0.
			return "0";
		}

		// Inserts text into a cell
		private static void InsertCellString(string cellReference, string text, Row row, uint styleIndex, SharedStringTable sst) {
			try {
				Cell cell = new Cell {
					CellReference = cellReference,
					DataType = new EnumValue<CellValues>(CellValues.SharedString),
					CellValue = new CellValue(InsertString(text, sst)),
					StyleIndex = styleIndex
				};
				InsertCell(cellReference, cell, row);
			} catch { }
		}

		// Finds and sets the index to the one representing an empty string
		public static void SetEmptyIndex(SharedStringTable sst) {
			// Inserting the empty string adds it only if absent, then caches its index.
			emptyIndex = InsertString(string.Empty, sst);
		}

		// Inserts empty cell into a cell
		private static Cell InsertEmptyCellString(string cellReference, Row row, uint styleIndex, SharedStringTable sst) {
			// Uses InsertCell, which scans the row for the right position.
			try {
				// Create the cell
				Cell cell = new Cell {
					CellReference = cellReference,
					DataType = new EnumValue<CellValues>(CellValues.SharedString),
					CellValue = new CellValue(emptyIndex),
					StyleIndex = styleIndex
				};

				// Add it to the document
				InsertCell(cellReference, cell, row);

				return cell;
			} catch { }

			return null;
		}

		// Inserts empty cell into a cell with pointer of the cell before it
		private static Cell InsertEmptyCellString(string cellReference, Row row, Cell cellPast, uint styleIndex, SharedStringTable sst) {
			// Inserts directly after cellPast without scanning, so cellPast must be the row's cell
			// just left of cellReference to keep column order; the new cell is returned so the
			// caller can chain.
			try {
				// Create the cell
				Cell cell = new Cell {
					CellReference = cellReference,
					DataType = new EnumValue<CellValues>(CellValues.SharedString),
					CellValue = new CellValue(emptyIndex),
					StyleIndex = styleIndex
				};

				// Add it to the document
				row.InsertAfter(cell, cellPast);

				return cell;				
			} catch { }

			return null;
		}

		/// <summary>
		/// F0 rounds to a whole number with no decimals, so 12.6 is written as 13.
		/// </summary>
		private static void InsertCellNumber(string cellReference, double value, Row row) {
			InsertCellNumber(cellReference, value.ToString("F0"), row);
		}

		private static void InsertCellNumber(string cellReference, int value, Row row) {
			InsertCellNumber(cellReference, value.ToString(), row);
		}

		/// <summary>
		/// The text is stored as given in a Number cell with data style 4, so it must already be a
		/// valid number.
		/// </summary>
		private static void InsertCellNumber(string cellReference, string value, Row row) {
			try {
				Cell cell = new Cell {
					CellReference = cellReference,
					DataType = new EnumValue<CellValues>(CellValues.Number),
					CellValue = new CellValue(value.ToString()),
					StyleIndex = 4U
				};
				InsertCell(cellReference, cell, row);
			} catch { }
		}

		private static void InsertCellFormula(string cellReference, string formula, Row row) {
			try {
				// No cached value is written, so the result appears only once the spreadsheet
				// application computes the formula.
				Cell cell = new Cell {
					CellReference = cellReference,
					DataType = new EnumValue<CellValues>(CellValues.Number),
					StyleIndex = 4U,
					CellFormula = new CellFormula(formula),
				};
				InsertCell(cellReference, cell, row);
			} catch { }
		}

		// Inserts a cell
		private static void InsertCell(string cellReference, Cell cell, Row row) {
			// Where to insert
			Cell refCell = null;

			// Loop through each cell 
			foreach (Cell current in row.Elements<Cell>()) {
				// Within one row, a shorter reference has fewer column letters and comes first;
				// same-length references compare as text, ignoring case. Inserting C5 into A5, B5,
				// AA5 passes A5 and B5 and goes before AA5; a reference equal to an existing one
				// goes after it.
				if (current.CellReference.Value.Length == cellReference.Length) {
					if (string.Compare(current.CellReference.Value, cellReference, true) > 0) {
						refCell = current;
						break;
					}
				}
				else if (current.CellReference.Value.Length > cellReference.Length) {
					refCell = current;
					break;
				}
			}

			// If inserting before another
			if (refCell != null) {
				row.InsertBefore(cell, refCell);
			}
			else {
				// If not just append then
				row.Append(cell);
			}
		}

		// Returns a Dictionary of columns and column names
		private static Dictionary<string, string> GetLocations() {
			try {
				Dictionary<string, string> locations = new Dictionary<string, string>();
				string startCol = "G";

				// The diameter label and the first round-diameter column share G.
				locations.Add("diameter", "G");

				// Pipes - Round
				locations.Add("roundDiameter", startCol);
				foreach (string s in App.pipeDiameters) {
					locations.Add("roundDiameter" + s, startCol);
					startCol = GetNextColumn(startCol);
				}

				// Pipes - Other
				locations.Add("otherDiameter", startCol);
				foreach (string s in App.pipeDiameters) {
					locations.Add("otherDiameter" + s, startCol);
					startCol = GetNextColumn(startCol);
				}

				// Pipes - Structures
				foreach (CatalogCategoryItem item in App.catalogCategoryItems.Where(a => a.end == false)) {
					locations.Add(item.header, startCol);
					foreach (CatalogFilterSecondary sec in item.catalogFilterSecondary) {
						locations.Add(item.header + "|" + sec.header, startCol);
						foreach (CatalogFilterTertiary tert in sec.catalogFilterTertiary) {
							locations.Add(item.header + "|" + sec.header + "|" + tert.header, startCol);
							startCol = GetNextColumn(startCol);
						}
					}
				}

				// Pipes - No Structures
				foreach (CatalogCategoryItem item in App.catalogCategoryItems.Where(a => a.end == true)) {
					locations.Add(item.header, startCol);
					foreach (string s in App.pipeDiameters) {
						locations.Add(item.header + "|" + s, startCol);
						startCol = GetNextColumn(startCol);
					}
				}

				// Smaller columns
				locations.Add("sod", startCol);
				startCol = GetNextColumn(startCol);
				locations.Add("concrete1", startCol);
				startCol = GetNextColumn(startCol);
				locations.Add("concrete2", startCol);
				startCol = GetNextColumn(startCol);
				locations.Add("steel", startCol);
				startCol = GetNextColumn(startCol);
				locations.Add("riprap", startCol);
				startCol = GetNextColumn(startCol);
				locations.Add("remarks", startCol);

				return locations;
			} catch { }

			return new Dictionary<string, string>();
		}

		// Given a string representing Excel Column, returns the next one
		private static string GetNextColumn(string oldColumn) {
			// Handles one- or two-letter columns, with '0' marking that there is no first letter:
			// F gives G, Z gives AA, AZ gives BA.
			try {
				char c = '0';
				char k = '0';
				// One char
				if (oldColumn.Length == 1) {
					k = oldColumn[0];
				}
				// Two chars
				else {
					c = oldColumn[0];
					k = oldColumn[1];
				}

				// End of first letter
				if (k == 'Z') {
					k = 'A';
					if (c == '0') {
						c = 'A';
					} else {
						++c;
					}
				} else {
					++k;
				}

				if (c == '0') {
					return k.ToString();
				} else {
					return c.ToString() + k.ToString();
				}
			} catch { }

			// An empty input makes the indexing throw, which leads here.
			return string.Empty;
		}

		// Reads the sheet and finds longest cell and updates column sizes
		private static List<double> GetColumnWidths(string startCol, string endCol, int starRow, Columns columns, WorksheetPart wsp, SharedStringTable sst) {
			// An empty MergeCells means no cell is skipped as a merge start.
			MergeCells mergeCells = new MergeCells();
			return GetColumnWidths(startCol, endCol, starRow, columns, mergeCells, wsp, sst);
		}

		// Reads the sheet and finds longest cell and updates column sizes - Also uses Merged Cells
		private static List<double> GetColumnWidths(string startCol, string endCol, int starRow, Columns columns, MergeCells mergeCells, WorksheetPart wsp, SharedStringTable sst) {
			try {
				List<double> columnWidths = new List<double>();

				// endCol is moved one past so the loops include it.
				endCol = GetNextColumn(endCol);

				uint i = 1U;
				for (string stopCol = startCol; stopCol != endCol; stopCol = GetNextColumn(stopCol)) {
					Column newCol = new Column();
					// Min and Max count from 1 regardless of startCol, so the Column elements line
					// up with the sheet only when startCol is A, as in every call here.
					newCol.Min = i;
					newCol.Max = i;
					newCol.Width = 5.0;
					newCol.CustomWidth = true;
					columns.Append(newCol);
					columnWidths.Add(0.0);
					i++;
				}

				foreach (Row rowCur in wsp.Worksheet.GetFirstChild<SheetData>().Elements<Row>()) {
					// Rows above starRow are skipped; ExportAnalysis passes 1, SetColumnWidths
					// passes 4.
					if (rowCur.RowIndex >= starRow) {
						int iCol = 0;
						for (string curCol = startCol; curCol != endCol; curCol = GetNextColumn(curCol)) {
							Cell cellCur = rowCur.Elements<Cell>().FirstOrDefault(a => (string)a.CellReference == curCol + rowCur.RowIndex.ToString() );
							if (cellCur != null && !mergeCells.Elements<MergeCell>().Any(a => a.Reference.Value.StartsWith(curCol + rowCur.RowIndex.ToString())) ) {
								string value = string.Empty;
								// Formula cells and cells with no data type are measured as empty,
								// giving the minimum width of about 2.14.
								if (cellCur.DataType == null || cellCur.CellFormula != null) {
									value = string.Empty;
								} else if (cellCur.DataType.Value == CellValues.SharedString) {
									value = sst.ElementAt(int.Parse(cellCur.InnerText)).InnerText;
								} else {
									value = cellCur.InnerText;
								}

								double newWidth;
								
								// Try to get column width from the measured value
								newWidth = Math.Truncate((value.Length * 7 + 15) / 7.0 * 256) / 256; 
								// The width grows from the character count: 10 characters give (70
								// + 15) / 7 = 12.1428..., times 256 truncated to 3108, divided by
								// 256 to 12.140625; only the widest cell in each column is kept.
								if (newWidth > columnWidths[iCol]) {
									columnWidths[iCol] = newWidth;
								}
							}
							iCol++;
						}
					}
				}

				return columnWidths;
			} catch { }

			// On an exception null is returned.
			return null;
		}
	}
}

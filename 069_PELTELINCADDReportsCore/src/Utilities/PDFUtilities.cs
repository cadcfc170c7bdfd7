/*
 * Builds and assembles PDF report files with iTextSharp. The summary report method combines a
 * column definition, a header definition read from a file and a list of row objects into one
 * table. Included columns set the widths, decide which header cells appear and how far group
 * headers span, and fix the order in which each row is written, followed by three ruled blank
 * rows. Other static methods merge several PDFs into one (optionally with a leading signature file
 * and one bookmark per file), stamp a date and "Page i of n" footer onto every page of an existing
 * PDF, and open a file with the system's associated program. The class has no fields, so the
 * methods share no state and each opens, writes and closes its own files.
 */
using PELTELIN.CADD.Reports.Core.Report_Data_Classes;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace PELTELIN.CADD.Reports.Core.Utilities
{
    public class PDFUtilities
    {
        #region Create Quantity Takeoff PDF Report Methods
        /// <summary>
        /// Writes the whole report to outputFilePath in one pass, replacing any existing file.
        /// Cells are placed strictly left to right, so the header definition's spans and the
        /// per-row loop must together fill each table row with exactly the number of included
        /// columns, or every later cell shifts.
        /// </summary>
        public static void CreatePdfSummaryReport(string reportTitle, SummaryReportDefinition summaryReportDefinition, List<SummaryTableData> summaryTableDataList, string summaryReportDefinitionsFile, string outputFilePath)
        {
            // Loaded first because the header cells, their titles, spans and alignment come from
            // this file, while the data columns come from summaryReportDefinition.
            SummaryReportHeaderDefinition summaryReportHeaderDefinition = SummaryReportDefinitions.GetSummaryReportHeaderDefinition(summaryReportDefinitionsFile);
            // Ledger pages; iText takes the margins in the order left, right, top, bottom, so this
            // gives 50 points left and top and 20 points right and bottom.
            Document document = new Document(PageSize.Ledger, 50, 20, 50, 20);
            // FileMode.Create creates or truncates the output file, and the writer must be
            // attached before Open so the document's content goes to this stream.
            PdfWriter writer = PdfWriter.GetInstance(document, new System.IO.FileStream(outputFilePath, System.IO.FileMode.Create));
            // Open has to follow the writer setup and precede any Add call.
            document.Open();

            Font font = new Font(Font.HELVETICA, 9, Font.NORMAL);
            Font fontBold = new Font(Font.HELVETICA, 9, Font.BOLD);

            //Figure out what and how many columns are being included in the PDF report.
            bool hasSection = false;
            bool hasPayItemNumber = false;
            bool hasLabel = false;
            bool hasPayItemDescription = false;
            bool hasMaximumMaintainanceSize = false;
            bool hasStructureType = false;
            bool hasStructureUsage = false;
            bool hasUnitOfMeasure = false;
            bool hasWorkZonespeed = false;
            bool hasTestLevel = false;
            bool hasExistingTempNew = false;
            bool hasNumberRequired = false;
            bool hasDuration = false;
            bool hasFrequency = false;
            bool hasLength = false;
            bool hasLengthRestriction = false;
            bool hasWidth = false;
            bool hasBarrierWidth = false;
            bool hasHazardWidth = false;
            bool hasThickness = false;
            bool hasCycles = false;
            bool hasAcresPerCycle = false;
            bool hasQuantityP = false;
            bool hasQuantityF = false;
            bool hasTotalQuantityP = false;
            bool hasTotalQuantityF = false;
            bool hasSecondaryQuantityUnit = false;
            bool hasSecondaryQuantityP = false;
            bool hasSecondaryQuantityF = false;
            bool hasConstructionPhase = false;
            bool hasWallNumber = false;
            bool hasSiteNumber = false;
            bool hasAlignmentName = false;
            bool hasBeginStation = false;
            bool hasEndStation = false;
            bool hasLocationDescription = false;
            bool hasOffset = false;
            bool hasSide = false;
            bool hasElementId = false;
            bool hasDesignerNotes = false;
            bool hasConstructionRemarks = false;
            // Names of included columns in definition order; only its Count is used below, as the
            // table's column total and the title's span.
            List<string> columnList = (from reportColumn in summaryReportDefinition.ReportColumns.Columns where reportColumn.Include == true select reportColumn.Name).ToList();
            float[] columnWidths = new float[columnList.Count];
            // i advances only for included columns, so columnWidths[k] is the width of the k-th
            // included column and lines up with the cells written later in that same order.
            // Example: widths 2, (excluded), 3 give columnWidths {2, 3}.
            int i = 0;
            foreach (ReportColumn reportColumn in summaryReportDefinition.ReportColumns.Columns)
            {
                if (reportColumn.Include == true)
                {
                    // Width is text parsed with the current culture; blank or non-numeric text
                    // throws FormatException, which leaves the method before the table is added.
                    // SetWidths treats the values as proportions, so {1, 2, 1} gives 25%, 50% and
                    // 25% of the table width.
                    columnWidths[i++] = float.Parse(reportColumn.Width);
                }       
                // Each flag records whether its named column is included; a name not listed here
                // sets no flag but still counts toward columnWidths when included. If a name
                // appears twice, the later entry's Include wins.
                if (reportColumn.Name == "Section")
                {
                    hasSection = reportColumn.Include;
                }
                else if (reportColumn.Name == "PayItemNumber")
                {
                    hasPayItemNumber = reportColumn.Include;
                }
                else if (reportColumn.Name == "Label")
                {
                    hasLabel = reportColumn.Include;
                }
                else if (reportColumn.Name == "PayItemDescription")
                {
                    hasPayItemDescription = reportColumn.Include;
                }
                else if (reportColumn.Name == "MaximumMaintainanceSize")
                {
                    hasMaximumMaintainanceSize = reportColumn.Include;
                }
                else if (reportColumn.Name == "StructureType")
                {
                    hasStructureType = reportColumn.Include;
                }
                else if (reportColumn.Name == "StructureUsage")
                {
                    hasStructureUsage = reportColumn.Include;
                }
                else if (reportColumn.Name == "UnitOfMeasure")
                {
                    hasUnitOfMeasure = reportColumn.Include;
                }
                else if (reportColumn.Name == "WorkZoneSpeed")
                {
                    hasWorkZonespeed = reportColumn.Include;
                }
                else if (reportColumn.Name == "TestLevel")
                {
                    hasTestLevel = reportColumn.Include;
                }
                else if (reportColumn.Name == "ExistingTempNew")
                {
                    hasExistingTempNew = reportColumn.Include;
                }
                else if (reportColumn.Name == "NumberRequired")
                {
                    hasNumberRequired = reportColumn.Include;
                }
                else if (reportColumn.Name == "Duration")
                {
                    hasDuration = reportColumn.Include;
                }
                else if (reportColumn.Name == "Frequency")
                {
                    hasFrequency = reportColumn.Include;
                }
                else if (reportColumn.Name == "Length")
                {
                    hasLength = reportColumn.Include;
                }
                else if (reportColumn.Name == "LengthRestriction")
                {
                    hasLengthRestriction = reportColumn.Include;
                }
                else if (reportColumn.Name == "Width")
                {
                    hasWidth = reportColumn.Include;
                }
                else if (reportColumn.Name == "BarrierWidth")
                {
                    hasBarrierWidth = reportColumn.Include;
                }
                else if (reportColumn.Name == "HazardWidth")
                {
                    hasHazardWidth = reportColumn.Include;
                }
                else if (reportColumn.Name == "Thickness")
                {
                    hasThickness = reportColumn.Include;
                }
                else if (reportColumn.Name == "Cycles")
                {
                    hasCycles = reportColumn.Include;
                }
                else if (reportColumn.Name == "AcresPerCycle")
                {
                    hasAcresPerCycle = reportColumn.Include;
                }
                else if (reportColumn.Name == "QuantityP")
                {
                    hasQuantityP = reportColumn.Include;
                }
                else if (reportColumn.Name == "QuantityF")
                {
                    hasQuantityF = reportColumn.Include;
                }
                else if (reportColumn.Name == "TotalQuantityP")
                {
                    hasTotalQuantityP = reportColumn.Include;
                }
                else if (reportColumn.Name == "TotalQuantityF")
                {
                    hasTotalQuantityF = reportColumn.Include;
                }
                else if (reportColumn.Name == "SecondaryQuantityUnit")
                {
                    hasSecondaryQuantityUnit = reportColumn.Include;
                }
                else if (reportColumn.Name == "SecondaryQuantityP")
                {
                    hasSecondaryQuantityP = reportColumn.Include;
                }
                else if (reportColumn.Name == "SecondaryQuantityF")
                {
                    hasSecondaryQuantityF = reportColumn.Include;
                }
                else if (reportColumn.Name == "ConstructionPhase")
                {
                    hasConstructionPhase = reportColumn.Include;
                }
                else if (reportColumn.Name == "WallNumber")
                {
                    hasWallNumber = reportColumn.Include;
                }
                else if (reportColumn.Name == "SiteNumber")
                {
                    hasSiteNumber = reportColumn.Include;
                }
                else if (reportColumn.Name == "AlignmentName")
                {
                    hasAlignmentName = reportColumn.Include;
                }
                else if (reportColumn.Name == "BeginStation")
                {
                    hasBeginStation = reportColumn.Include;
                }
                else if (reportColumn.Name == "EndStation")
                {
                    hasEndStation = reportColumn.Include;
                }
                else if (reportColumn.Name == "LocationDescription")
                {
                    hasLocationDescription = reportColumn.Include;
                }
                else if (reportColumn.Name == "Offset")
                {
                    hasOffset = reportColumn.Include;
                }
                else if (reportColumn.Name == "Side")
                {
                    hasSide = reportColumn.Include;
                }
                else if (reportColumn.Name == "ElementId")
                {
                    hasElementId = reportColumn.Include;
                }
                else if (reportColumn.Name == "DesignNotes")
                {
                    hasDesignerNotes = reportColumn.Include;
                }
                else if (reportColumn.Name == "ConstructionRemarks")
                {
                    hasConstructionRemarks = reportColumn.Include;
                }
            }

            //Create and set up the PDF table for the quantity data
            PdfPTable table = new PdfPTable(columnWidths.Length);
            // One table column per included report column; each AddCell fills the next free slot,
            // and a row is complete after columnWidths.Length slots.
            table.SetWidths(columnWidths);
            table.DefaultCell.Border = 0;

            //First build the report title portion of the header
            PdfPCell cell = new PdfPCell(new Phrase(reportTitle, FontFactory.GetFont(FontFactory.HELVETICA, 10, Font.BOLD)));
            // Spanning every included column makes the title fill a row by itself, so the header
            // cells start on a fresh row.
            cell.Colspan = columnList.Count;
            cell.HorizontalAlignment = Element.ALIGN_CENTER;
            cell.VerticalAlignment = Element.ALIGN_MIDDLE;
            cell.BorderWidth = 0;
            // Zeroing all borders first and then setting only the bottom width leaves a single
            // 1-point rule under the cell; every cell in this table is built the same way.
            cell.BorderWidthBottom = 1.0f;
            cell.BorderColorBottom = BaseColor.Black;
            table.AddCell(cell);

            //Next build the report header using the preferences found in the header settings file as well as the updated column names from the quantity columns settings file
            foreach (HeaderCell headerCell in summaryReportHeaderDefinition.HeaderCells)
            {
                // Each test skips a header cell whose data column is excluded. The group headers
                // Length, Width, Quantity, TotalQuantity, SecondaryQuantity and Location are
                // skipped only when every column they cover is excluded. A header cell whose name
                // matches none of these tests, or whose column is included, is always added.
                if (headerCell.Name == "Section" && hasSection == false)
                {
                    continue;
                }
                else if (headerCell.Name == "PayItemNumber" && hasPayItemNumber == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Label" && hasLabel == false)
                {
                    continue;
                }
                else if (headerCell.Name == "PayItemDescription" && hasPayItemDescription == false)
                {
                    continue;
                }
                else if (headerCell.Name == "MaximumMaintainanceSize" && hasMaximumMaintainanceSize == false)
                {
                    continue;
                }
                else if (headerCell.Name == "StructureType" && hasStructureType == false)
                {
                    continue;
                }
                else if (headerCell.Name == "StructureUsage" && hasStructureUsage == false)
                {
                    continue;
                }
                else if (headerCell.Name == "UnitOfMeasure" && hasUnitOfMeasure == false)
                {
                    continue;
                }
                else if (headerCell.Name == "WorkZoneSpeed" && hasWorkZonespeed == false)
                {
                    continue;
                }
                else if (headerCell.Name == "TestLevel" && hasTestLevel == false)
                {
                    continue;
                }
                else if (headerCell.Name == "ExistingTempNew" && hasExistingTempNew == false)
                {
                    continue;
                }
                else if (headerCell.Name == "NumberRequired" && hasNumberRequired == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Duration" && hasDuration == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Frequency" && hasFrequency == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Length" && hasLength == false && hasLengthRestriction == false)
                {
                    // Length stays if either Length or LengthRestriction is included; its span is
                    // trimmed further down.
                    continue;
                }
                else if (headerCell.Name == "Width" && hasWidth == false && hasBarrierWidth == false && hasHazardWidth == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Thickness" && hasThickness == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Cycles" && hasCycles == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Quantity" && hasAcresPerCycle == false && hasQuantityP == false && hasQuantityF == false)
                {
                    // The Quantity group counts AcresPerCycle along with QuantityP and QuantityF,
                    // so any one of the three keeps this header.
                    continue;
                }
                else if (headerCell.Name == "TotalQuantity" && hasTotalQuantityP == false && hasTotalQuantityF == false)
                {
                    continue;
                }
                else if (headerCell.Name == "SecondaryQuantity" && hasSecondaryQuantityUnit == false && hasSecondaryQuantityP == false && hasSecondaryQuantityF == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Location" && hasConstructionPhase == false && hasWallNumber == false && hasSiteNumber == false && hasAlignmentName == false && hasBeginStation == false && hasEndStation == false && hasLocationDescription == false && hasOffset == false && hasSide == false && hasElementId == false)
                {
                    // Location is dropped only when all ten location columns are excluded.
                    continue;
                }
                else if (headerCell.Name == "DesignNotes" && hasDesignerNotes == false)
                {
                    continue;
                }
                else if (headerCell.Name == "ConstructionRemarks" && hasConstructionRemarks == false)
                {
                    continue;
                }
                else if (headerCell.Name == "LengthFt" && hasLength == false)
                {
                    // Child headers such as LengthFt, WidthFt and ThicknessIn have their own names
                    // but are tied to the Length, Width and Thickness column flags.
                    continue;
                }
                else if (headerCell.Name == "LengthRestriction" && hasLengthRestriction == false)
                {
                    continue;
                }
                else if (headerCell.Name == "WidthFt" && hasWidth == false)
                {
                    continue;
                }
                else if (headerCell.Name == "BarrierWidth" && hasBarrierWidth == false)
                {
                    continue;
                }
                else if (headerCell.Name == "HazardWidth" && hasHazardWidth == false)
                {
                    continue;
                }
                else if (headerCell.Name == "ThicknessIn" && hasThickness == false)
                {
                    continue;
                }
                else if (headerCell.Name == "AcresPerCycle" && hasAcresPerCycle == false)
                {
                    continue;
                }
                else if (headerCell.Name == "QuantityP" && hasQuantityP == false)
                {
                    continue;
                }
                else if (headerCell.Name == "QuantityF" && hasQuantityF == false)
                {
                    continue;
                }
                else if (headerCell.Name == "TotalQuantityP" && hasTotalQuantityP == false)
                {
                    continue;
                }
                else if (headerCell.Name == "TotalQuantityF" && hasTotalQuantityF == false)
                {
                    continue;
                }
                else if (headerCell.Name == "SecondaryQuantityUnit" && hasSecondaryQuantityUnit == false)
                {
                    continue;
                }
                else if (headerCell.Name == "SecondaryQuantityP" && hasSecondaryQuantityP == false)
                {
                    continue;
                }
                else if (headerCell.Name == "SecondaryQuantityF" && hasSecondaryQuantityF == false)
                {
                    continue;
                }
                else if (headerCell.Name == "ConstructionPhase" && hasConstructionPhase == false)
                {
                    continue;
                }
                else if (headerCell.Name == "WallNumber" && hasWallNumber == false)
                {
                    continue;
                }
                else if (headerCell.Name == "SiteNumber" && hasSiteNumber == false)
                {
                    continue;
                }
                else if (headerCell.Name == "AlignmentName" && hasAlignmentName == false)
                {
                    continue;
                }
                else if (headerCell.Name == "BeginStation" && hasBeginStation == false)
                {
                    continue;
                }
                else if (headerCell.Name == "EndStation" && hasEndStation == false)
                {
                    continue;
                }
                else if (headerCell.Name == "LocationDescription" && hasLocationDescription == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Offset" && hasOffset == false)
                {
                    continue;
                }
                else if (headerCell.Name == "Side" && hasSide == false)
                {
                    continue;
                }
                else if (headerCell.Name == "ElementId" && hasElementId == false)
                {
                    continue;
                }

                // Spans come from the header definition; Convert.ToInt32 maps a null value to 0.
                int rowSpan = Convert.ToInt32(headerCell.RowSpan);
                int colSpan = Convert.ToInt32(headerCell.ColumnSpan);

                //Offset column span based upon available data columns
                if (headerCell.Name == "Length")
                {
                    // A group header's span counts every child column and loses one per excluded
                    // child. Example: a Length span of 2 with LengthRestriction excluded becomes
                    // 1, matching the one remaining child column.
                    if (hasLength == false) colSpan--;
                    if (hasLengthRestriction == false) colSpan--;
                }
                else if (headerCell.Name == "Width")
                {
                    if (hasWidth == false) colSpan--;
                    if (hasBarrierWidth == false) colSpan--;
                    if (hasHazardWidth == false) colSpan--;
                }
                else if (headerCell.Name == "Quantity")
                {
                    if (hasAcresPerCycle == false) colSpan--;
                    if (hasQuantityP == false) colSpan--;
                    if (hasQuantityF == false) colSpan--;
                }
                else if (headerCell.Name == "TotalQuantity")
                {
                    if (hasTotalQuantityP == false) colSpan--;
                    if (hasTotalQuantityF == false) colSpan--;
                }
                else if (headerCell.Name == "SecondaryQuantity")
                {
                    if (hasSecondaryQuantityUnit == false) colSpan--;
                    if (hasSecondaryQuantityP == false) colSpan--;
                    if (hasSecondaryQuantityF == false) colSpan--;
                }
                else if (headerCell.Name == "Location")
                {
                    // Example: a Location span of 10 with only AlignmentName, BeginStation and
                    // EndStation included loses seven, leaving 3.
                    if (hasConstructionPhase == false) colSpan--;
                    if (hasWallNumber == false) colSpan--;
                    if (hasSiteNumber == false) colSpan--;
                    if (hasAlignmentName == false) colSpan--;
                    if (hasBeginStation == false) colSpan--;
                    if (hasEndStation == false) colSpan--;
                    if (hasLocationDescription == false) colSpan--;
                    if (hasOffset == false) colSpan--;
                    if (hasSide == false) colSpan--;
                    if (hasElementId == false) colSpan--;
                }
                
                // The title text comes from the header definition rather than from the column's
                // name, in 10-point bold Helvetica.
                PdfPCell cell2 = new PdfPCell(new Phrase(headerCell.Title, FontFactory.GetFont(FontFactory.HELVETICA, 10, Font.BOLD)));
                cell2.Colspan = colSpan;
                // A row span above 1 makes the cell also fill the same slots in the following
                // rows, which the table then passes over when placing later cells.
                cell2.Rowspan = rowSpan;
                cell2.HorizontalAlignment = Element.ALIGN_CENTER;
                cell2.VerticalAlignment = Element.ALIGN_MIDDLE;
                cell2.BorderWidth = 0;
                cell2.BorderWidthBottom = 1.0f;
                cell2.BorderColorBottom = BaseColor.Black;

                // Overrides the centering set above: "RIGHT" and "CENTER" match exactly, and
                // anything else, including null or lower case, gives left alignment.
                if (headerCell.TextAlignment == "RIGHT")
                    cell2.HorizontalAlignment = Element.ALIGN_RIGHT;
                else if (headerCell.TextAlignment == "CENTER")
                    cell2.HorizontalAlignment = Element.ALIGN_CENTER;
                else
                    cell2.HorizontalAlignment = Element.ALIGN_LEFT;

                table.AddCell(cell2);
            }

            //Finally populate the report using the updated column names from the quantity columns settings file
            string unitOfMeasure = "";
            // Both units persist across rows and each remembers the last non-blank value seen. A
            // row with a blank unit therefore formats its quantities with an earlier row's unit,
            // and before any unit is seen they are empty.
            string secondaryQuantityUnit = "";
            // An empty list still yields the title, the header and the three filler rows.
            foreach (SummaryTableData summaryTableData in summaryTableDataList)
            {
                // Cells are written only for included columns and in definition order, the same
                // order that built columnWidths, so each value falls under its header.
                foreach (ReportColumn reportColumn in summaryReportDefinition.ReportColumns.Columns)
                {
                    if (reportColumn.Include == true)
                    {
                        // Starts empty so a column name with no branch below still yields a blank
                        // cell and keeps the row at full width.
                        string strCellInfo = "";
                        if (reportColumn.Name == "Section")
                            strCellInfo = summaryTableData.Section;
                        else if (reportColumn.Name == "PayItemNumber")
                            strCellInfo = summaryTableData.PayItemNumber;
                        else if (reportColumn.Name == "Label")
                            strCellInfo = summaryTableData.Label;
                        else if (reportColumn.Name == "PayItemDescription")
                            strCellInfo = summaryTableData.PayItemDescription;
                        else if (reportColumn.Name == "MaximumMaintainanceSize")
                            strCellInfo = summaryTableData.MaximumMaintainanceSize;
                        else if (reportColumn.Name == "StructureType")
                            strCellInfo = summaryTableData.StructureType;
                        else if (reportColumn.Name == "StructureUsage")
                            strCellInfo = summaryTableData.StructureUsage;
                        else if (reportColumn.Name == "UnitOfMeasure")
                        {
                            // This row's unit is saved in time for its QuantityP only because the
                            // UnitOfMeasure column comes earlier in the row. If it comes later or
                            // is excluded, QuantityP is formatted with a previous row's unit or an
                            // empty one.
                            if (string.IsNullOrWhiteSpace(summaryTableData.UnitOfMeasure) == false)
                            {
                                unitOfMeasure = summaryTableData.UnitOfMeasure; //save so we have the units for the table
                            }
                            
                            strCellInfo = summaryTableData.UnitOfMeasure;
                        }
                        else if (reportColumn.Name == "WorkZoneSpeed")
                            strCellInfo = summaryTableData.WorkZoneSpeed;
                        else if (reportColumn.Name == "TestLevel")
                            strCellInfo = summaryTableData.TestLevel;
                        else if (reportColumn.Name == "ExistingTempNew")
                            strCellInfo = summaryTableData.ExistingTempNew;
                        else if (reportColumn.Name == "NumberRequired")
                            strCellInfo = summaryTableData.NumberRequired;
                        else if (reportColumn.Name == "Duration")
                            strCellInfo = summaryTableData.Duration;
                        else if (reportColumn.Name == "Frequency")
                            strCellInfo = summaryTableData.Frequency;
                        else if (reportColumn.Name == "Length")
                            strCellInfo = summaryTableData.Length;
                        else if (reportColumn.Name == "LengthRestriction")
                            strCellInfo = summaryTableData.LengthRestriction;
                        else if (reportColumn.Name == "Width")
                            strCellInfo = summaryTableData.Width;
                        else if (reportColumn.Name == "BarrierWidth")
                            strCellInfo = summaryTableData.BarrierWidth;
                        else if (reportColumn.Name == "HazardWidth")
                            strCellInfo = summaryTableData.HazardWidth;
                        else if (reportColumn.Name == "Thickness")
                            strCellInfo = summaryTableData.Thickness;
                        else if (reportColumn.Name == "Cycles")
                            strCellInfo = summaryTableData.Cycles;
                        else if (reportColumn.Name == "AcresPerCycle")
                            strCellInfo = summaryTableData.AcresPerCycle;
                        else if (reportColumn.Name == "QuantityP")
                        {
                            // Zero and negative quantities leave the cell blank instead of
                            // printing a number.
                            if (summaryTableData.QuantityP > 0)
                            {
                                // numPlaces comes from the unit saved in this or an earlier row,
                                // not necessarily this row's own unit.
                                int numPlaces = ExcelUtilities.GetNumDecimalPlaces(unitOfMeasure);
                                // Count units get numPlaces decimals and all other units one more.
                                // Example: numPlaces 1, a non-count unit and 3.456 give
                                // Math.Round(3.456, 2) = 3.46, shown as "3.46"; with a count unit,
                                // 2.0 shows as "2.0".
                                if (ExcelUtilities.GetUnitOfMeasureType(unitOfMeasure) == "Count")
                                {
                                    // Math.Round defaults to banker's rounding, so a midpoint such
                                    // as 2.5 at zero places becomes 2.
                                    strCellInfo = Math.Round(summaryTableData.QuantityP, numPlaces).ToString($"F{numPlaces}"); //This allows trailing zeros to be displayed
                                }
                                else
                                {
                                    strCellInfo = Math.Round(summaryTableData.QuantityP, numPlaces + 1).ToString($"F{numPlaces + 1}"); //This allows trailing zeros to be displayed
                                }
                            }
                        }
                        else if (reportColumn.Name == "QuantityF")
                            strCellInfo = summaryTableData.QuantityF;
                        else if (reportColumn.Name == "TotalQuantityP")
                        {
                            // Unlike QuantityP, the total is parsed from text and uses numPlaces
                            // for every unit type, and zero or negative values are still printed.
                            // Text that fails to parse under the current culture leaves the cell
                            // blank.
                            int numPlaces = ExcelUtilities.GetNumDecimalPlaces(unitOfMeasure);
                                double totalQuantityP;
                                if (double.TryParse(summaryTableData.TotalQuantityP,out totalQuantityP))
                                {
                                    // Example: numPlaces 2 and "14.5" give "14.50".
                                    strCellInfo = Math.Round(totalQuantityP, numPlaces).ToString($"F{numPlaces}");
                            }
                        }
                        else if (reportColumn.Name == "TotalQuantityF")
                            strCellInfo = summaryTableData.TotalQuantityF;
                        else if (reportColumn.Name == "SecondaryQuantityUnit")
                        {
                            // Mirrors the primary unit: the last non-blank secondary unit is kept
                            // for SecondaryQuantityP in this and later rows.
                            if(string.IsNullOrWhiteSpace(summaryTableData.SecondaryQuantityUnit) == false)
                            {
                                secondaryQuantityUnit = summaryTableData.SecondaryQuantityUnit; //save so we have the units for the table
                            }
                            
                            strCellInfo = summaryTableData.SecondaryQuantityUnit;
                        }
                        else if (reportColumn.Name == "SecondaryQuantityP")
                        {
                            // Same rules as QuantityP but driven by the saved secondary unit:
                            // non-positive values stay blank, count units use numPlaces decimals
                            // and others one more.
                            if (summaryTableData.SecondaryQuantityP > 0)
                            {
                                int numPlaces = ExcelUtilities.GetNumDecimalPlaces(secondaryQuantityUnit);
                                if (ExcelUtilities.GetUnitOfMeasureType(secondaryQuantityUnit) == "Count")
                                {
                                    strCellInfo = Math.Round(summaryTableData.SecondaryQuantityP, numPlaces).ToString($"F{numPlaces}"); //This allows trailing zeros to be displayed
                                }
                                else
                                {
                                    strCellInfo = Math.Round(summaryTableData.SecondaryQuantityP, numPlaces + 1).ToString($"F{numPlaces + 1}"); //This allows trailing zeros to be displayed
                                }
                            }
                        }
                        else if (reportColumn.Name == "SecondaryQuantityF")
                            strCellInfo = summaryTableData.SecondaryQuantityF;
                        else if (reportColumn.Name == "ConstructionPhase")
                            strCellInfo = summaryTableData.ConstructionPhase;
                        else if (reportColumn.Name == "WallNumber")
                            strCellInfo = summaryTableData.WallNumber;
                        else if (reportColumn.Name == "SiteNumber")
                            strCellInfo = summaryTableData.SiteNumber;
                        else if (reportColumn.Name == "AlignmentName")
                            strCellInfo = summaryTableData.AlignmentName;
                        else if (reportColumn.Name == "BeginStation")
                            strCellInfo = summaryTableData.BeginStation;
                        else if (reportColumn.Name == "EndStation")
                            strCellInfo = summaryTableData.EndStation;
                        else if (reportColumn.Name == "LocationDescription")
                            strCellInfo = summaryTableData.LocationDescription;
                        else if (reportColumn.Name == "Offset")
                            strCellInfo = string.Format("{0:0.00}", Convert.ToDouble(summaryTableData.Offset));
                        else if (reportColumn.Name == "Side")
                            strCellInfo = summaryTableData.Side;
                        else if (reportColumn.Name == "ElementId")
                            strCellInfo = summaryTableData.ObjectId;
                        else if (reportColumn.Name == "DesignNotes")
                            strCellInfo = summaryTableData.DesignNotes;
                        else if (reportColumn.Name == "ConstructionRemarks")
                            strCellInfo = summaryTableData.ConstructionRemarks;

                        PdfPCell cell3 = new PdfPCell(new Phrase(strCellInfo, FontFactory.GetFont(FontFactory.HELVETICA, 10, Font.NORMAL)));

                        cell3.HorizontalAlignment = Element.ALIGN_CENTER;
                        cell3.VerticalAlignment = Element.ALIGN_TOP;
                        cell3.BorderWidth = 0;
                        cell3.BorderWidthBottom = 1.0f;
                        cell3.BorderColorBottom = BaseColor.Black;
                        // The column's TextAlignment replaces the centered default just set, using
                        // the same exact-match rule as the header cells.
                        if (reportColumn.TextAlignment == "RIGHT")
                            cell3.HorizontalAlignment = Element.ALIGN_RIGHT;
                        else if (reportColumn.TextAlignment == "CENTER")
                            cell3.HorizontalAlignment = Element.ALIGN_CENTER;
                        else
                            cell3.HorizontalAlignment = Element.ALIGN_LEFT;

                        // After one cell per included column the table moves on to the next row.
                        table.AddCell(cell3);
                    }
                }
            }

            //Finish with adding blank rows to the bottom of the page
            for (int rowNum = 0; rowNum < 3; rowNum++)
            {
                // Three trailing rows with one cell per included column give ruled blank lines
                // below the data; only the PayItemNumber column shows "...".
                foreach (ReportColumn reportColumn in summaryReportDefinition.ReportColumns.Columns)
                {
                    if (reportColumn.Include == true)
                    {
                        string strCellInfo = "";
                        if (reportColumn.Name == "PayItemNumber")
                            strCellInfo = "...";
                        PdfPCell cell4 = new PdfPCell(new Phrase(strCellInfo, FontFactory.GetFont(FontFactory.HELVETICA, 10, Font.NORMAL)));
                        // Filler cells are always left-aligned, whatever the column's
                        // TextAlignment.
                        cell4.HorizontalAlignment = Element.ALIGN_LEFT;
                        cell4.VerticalAlignment = Element.ALIGN_TOP;
                        cell4.BorderWidth = 0;
                        cell4.BorderWidthBottom = 1.0f;
                        cell4.BorderColorBottom = BaseColor.Black;
                        table.AddCell(cell4);
                    }
                }
            }

            // The table is added in one call and iText breaks it across pages as needed; closing
            // the document completes the PDF in the output file.
            document.Add(table);
            document.Close();
        }
        #endregion
        #region Create Project PDF Methods

        public static void CreateProjectPDF(List<string> inputFileList, string outputFilePath)
        {
            // A project PDF is a plain merge of the inputs in list order, with no bookmarks or
            // footer.
            MergePdfFiles(inputFileList, outputFilePath);
        }
        #endregion
        #region Utility PDF Methods

        /// <summary>
        /// Appends every page of each input file, in list order, to a new file at outputFilePath,
        /// replacing any existing file.
        /// </summary>
        public static void MergePdfFiles(List<string> inputFileList, string outputFilePath)
        {
            Document document = new Document();

            using (System.IO.FileStream filestream = new System.IO.FileStream(outputFilePath, System.IO.FileMode.Create))
            {
                // PdfCopy must exist before Open so the copied pages go to filestream.
                PdfCopy copy = new PdfCopy(document, filestream);
                document.Open();

                foreach (string inputFilePath in inputFileList)
                {
                    PdfReader reader = new PdfReader(inputFilePath);
                    // Turns named link targets into explicit page destinations so links still lead
                    // to the right pages once the pages are copied.
                    reader.ConsolidateNamedDestinations();

                    // PdfReader numbers pages from 1 through NumberOfPages inclusive.
                    for (int i = 1; i <= reader.NumberOfPages; i++)
                    {

                        PdfImportedPage page = copy.GetImportedPage(reader, i);
                        copy.AddPage(page);
                    }

                    // Form fields are copied only from inputs that have an AcroForm; other files
                    // contribute just their pages.
                    PrAcroForm form = reader.AcroForm;

                    if (form != null)
                    {
                        copy.CopyAcroForm(reader);
                    }

                    // Each reader is closed once its pages and form are copied, before the next
                    // file is opened.
                    reader.Close();
                }

                // The copy is closed before the document and both inside the using block, so the
                // PDF is finished before the stream is disposed.
                copy.Close();
                document.Close();
            }
        }

        /// <summary>
        /// Works like MergePdfFiles, but first adds signatureFilePath when that file exists and
        /// gives each merged file a bookmark named after it. Chapter numbers follow merge order:
        /// the signature file takes 1 and the inputs start at 2, and with no signature file the
        /// inputs start at 1.
        /// </summary>
        public static void MergePdfFilesWithBookmarks(List<string> inputFileList, string outputFilePath, string signatureFilePath)
        {
            Document document = new Document();

            using (System.IO.FileStream filestream = new System.IO.FileStream(outputFilePath, System.IO.FileMode.Create))
            {
                PdfCopy copy = new PdfCopy(document, filestream);
                document.Open();

                // chapter_nbr is the number for the next chapter and is shared by the signature
                // step and the input loop.
                int chapter_nbr = 1;
                Chapter chapter = null;

                // File.Exists returns false for a null, empty or missing path, in which case the
                // signature step is skipped and the inputs start at chapter 1.
                if (System.IO.File.Exists(signatureFilePath))
                {
                    PdfReader reader2 = new PdfReader(signatureFilePath);
                    reader2.ConsolidateNamedDestinations();

                    // Added before the pages are copied, so the bookmark points at the first of them.
                    // The bookmark title is the file name after the last backslash with ".pdf"
                    // removed. The match is case-sensitive, so a name ending in .PDF keeps its
                    // extension.
                    string chapterBookmark2 = signatureFilePath.Substring(signatureFilePath.LastIndexOf("\\") + 1).Replace(".pdf", "");
                    chapter = new iTextSharp.text.Chapter(new iTextSharp.text.Paragraph(chapterBookmark2), chapter_nbr);
                    document.Add(chapter);

                    for (int i = 1; i <= reader2.NumberOfPages; i++)
                    {
                        PdfImportedPage page2 = copy.GetImportedPage(reader2, i);
                        copy.AddPage(page2);
                    }

                    PrAcroForm form2 = reader2.AcroForm;

                    if (form2 != null)
                    {
                        copy.CopyAcroForm(reader2);
                    }

                    reader2.Close();
                    // Bumped so the first input file gets the next chapter number.
                    chapter_nbr++;
                }

                // Input files follow the optional signature file in list order, each copied as in
                // MergePdfFiles and given its own chapter.
                foreach (string inputFilePath in inputFileList)
                {
                    PdfReader reader = new PdfReader(inputFilePath);
                    reader.ConsolidateNamedDestinations();

                    // Same title rule as for the signature file. Example: Plans\Sheet01.pdf
                    // becomes Sheet01. A path using only forward slashes is kept whole, folders
                    // included, and every ".pdf" anywhere in the name is removed.
                    string chapterBookmark = inputFilePath.Substring(inputFilePath.LastIndexOf("\\") + 1).Replace(".pdf", "");
                    chapter = new iTextSharp.text.Chapter(new iTextSharp.text.Paragraph(chapterBookmark), chapter_nbr);
                    document.Add(chapter);

                    for (int i = 1; i <= reader.NumberOfPages; i++)
                    {

                        PdfImportedPage page = copy.GetImportedPage(reader, i);
                        copy.AddPage(page);
                    }

                    PrAcroForm form = reader.AcroForm;

                    if (form != null)
                    {
                        copy.CopyAcroForm(reader);
                    }

                    reader.Close();
                    chapter_nbr++;
                }

                copy.Close();
                document.Close();

            }

        }
        #endregion
        #region Utility Data Methods
        /// <summary>
        /// Copies inputFilePath to outputFilePath with a footer stamped over every page: the
        /// current date and time at the bottom left and "Page i of n" at the bottom right. The
        /// output is opened with FileShare.None, so no other handle can open it until the stamper
        /// finishes.
        /// </summary>
        public static void AddPageFooter(string inputFilePath, string outputFilePath)
        {
            PdfReader reader = new PdfReader(inputFilePath);
            reader.ConsolidateNamedDestinations();

            using (System.IO.FileStream filestream = new System.IO.FileStream(outputFilePath, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None))
            {
                var stamper = new PdfStamper(reader, filestream);

                // The total is read once so every page shows the same n. Example: in a 5-page file
                // the third page reads "Page 3 of 5".
                int pages = reader.NumberOfPages;
                // Standard Helvetica with Windows-1252 encoding, shared by both footer texts.
                BaseFont baseFont = BaseFont.CreateFont(BaseFont.HELVETICA, BaseFont.CP1252, BaseFont.EMBEDDED);
                for (int i = 1; i <= pages; i++)
                {
                    // Over content is drawn on top of whatever the page already shows, so the
                    // footer is not hidden by page content.
                    PdfContentByte canvas = stamper.GetOverContent(i);

                    // print date in bottom left corner
                    canvas.BeginText();
                    // Text coordinates are in points from the page's lower-left corner, so (20,
                    // 20) sits just inside the bottom-left edge.
                    canvas.SetTextMatrix(20, 20);
                    canvas.SetFontAndSize(baseFont, 8);
                    // DateTime.Now is read again for each page and printed in the current
                    // culture's default format.
                    canvas.ShowText(DateTime.Now.ToString());
                    canvas.EndText();

                    // print page number in bottom right corner
                    string text = string.Format("Page {0} of {1}", i, pages);

                    // Asks for the page's over content again so the page number goes into a
                    // separate text block.
                    PdfContentByte cb = stamper.GetOverContent(i);

                    cb.BeginText();
                    // The x of 1140 points is fixed rather than taken from each page's size, so it
                    // lands near the right edge only on pages about as wide as the Ledger pages
                    // the summary report creates.
                    cb.SetTextMatrix(1140, 20);
                    cb.SetFontAndSize(baseFont, 10);
                    cb.ShowText(text);
                    cb.EndText();

                }
                reader.Close();
                // Closing the stamper writes the stamped PDF to filestream.
                stamper.Close();
            }
        }
        #endregion
        #region Open File Methods
        public static void OpenPdfFile(string filePath)
        {
            // UseShellExecute makes the operating system open the file with the program associated
            // with its extension instead of trying to run it as an executable.
            Process.Start(new ProcessStartInfo(filePath) { UseShellExecute = true });
        }
        #endregion
    }
}

/*
 * Builds report PDFs with iText. One method draws a summary table from a column definition, a
 * header layout file and a list of rows. Others join PDF files into one, optionally adding a
 * bookmark for each source and a leading signature document, and stamp a date and a page-number
 * footer on every page of a finished PDF. The aliases below bind names such as PdfReader and
 * PdfWriter to the iText 7 types, so the footer method names its iTextSharp reader in full. All
 * methods are static, share no state, and open and close their own files.
 */
using System.Data;
using System.IO;
using System.Linq;
using iText.Kernel.Geom;
using PELTELIN.CADD.Reports.Xml.Data;
using PageSize = iText.Kernel.Geom.PageSize;
using PdfWriter = iText.Kernel.Pdf.PdfWriter;
using PdfDocument = iText.Kernel.Pdf.PdfDocument;
using PdfReader = iText.Kernel.Pdf.PdfReader;
using PdfOutline = iText.Kernel.Pdf.PdfOutline;
using iText.Kernel.Font;
using iText.IO.Font.Constants;
using Table = iText.Layout.Element.Table;
using iText.Layout.Element;
using Document = iText.Layout.Document;
using PELTELIN.CADD.Reports.Data;
using iText.Layout.Properties;
using Paragraph = iText.Layout.Element.Paragraph;
using System.Collections.Generic;
using System;
using iText.Kernel.Pdf;
using iText.Kernel.Pdf.Navigation;
using iTextSharp.text.pdf;
using DataTable = System.Data.DataTable;
using iText.Layout;

namespace PELTELIN.CADD.Reports
{
    /// <summary>
    /// Has only static methods and no fields, so calls don't affect each other and each one manages
    /// its own files from start to finish.
    /// </summary>
    public class PDFUtilities
    {
        /// <summary>
        /// Draws the summary report as one table on ledger pages and writes it to outputFilePath.
        /// The column definition decides everything: its included columns, in their listed order,
        /// set the table's column count and widths, which header cells appear and with what spans,
        /// and which row field fills each cell. Header layout comes from the separate definitions
        /// file. Rows are written in list order, with no sorting or grouping.
        /// </summary>
        public static void CreatePdfSummaryReport(
            string reportTitle,
            SummaryReportDefinition summaryReportDefinition,
            List<SummaryTableData> summaryTableDataList,
            string summaryReportDefinitionsFile,
            string outputFilePath)
        {
            // Header cells, meaning group titles, sub-column titles and their spans, come from
            // this XML file and not from summaryReportDefinition. The header filtering below only
            // lines up if both use the same column names.
            SummaryReportHeaderDefinition summaryReportHeaderDefinition = SummaryReportDefinitionsXmlData.GetSummaryReportHeaderDefinition(summaryReportDefinitionsFile);

            // The writer, PDF document and layout document are chained together. Closing the
            // layout document at the end flushes and closes the other two, which finishes the
            // file.
            var writer = new PdfWriter(outputFilePath);
            var pdfDoc = new PdfDocument(writer);
            // iText's ledger size is 1224 by 792 points, a landscape page; AddPageFoooter places
            // its page number inside that width.
            var document = new Document(pdfDoc, PageSize.LEDGER);

            // Margins are given as top, right, bottom, left: 50 points above and below, 20 at each
            // side.
            document.SetMargins(50, 20, 50, 20);

            // The standard Helvetica fonts need no font file. normalFont is used for data cells,
            // boldFont for the title and header cells.
            PdfFont normalFont = PdfFontFactory.CreateFont(StandardFonts.HELVETICA);
            PdfFont boldFont = PdfFontFactory.CreateFont(StandardFonts.HELVETICA_BOLD);

            // There is one flag for each known column name, and all start false. A column the
            // definition never mentions stays excluded from header filtering and span arithmetic.
            bool includeSection = false;
            bool includePayItemNumber = false;
            bool includeLabel = false;
            bool includePayItemDescription = false;
            bool includeMaximumMaintainanceSize = false;
            bool includeStructureType = false;
            bool includeStructureUsage = false;
            bool includeUnitOfMeasure = false;
            bool includeWorkZoneSpeed = false;
            bool includeTestLevel = false;
            bool includeExistingTempNew = false;
            bool includeNumberRequired = false;
            bool includeDuration = false;
            bool includeFrequency = false;
            bool includeLength = false;
            bool includeLengthRestriction = false;
            bool includeWidth = false;
            bool includeBarrierWidth = false;
            bool includeHazardWidth = false;
            bool includeThickness = false;
            bool includeCycles = false;
            bool includeAcresPerCycle = false;
            bool includeQuantityP = false;
            bool includeQuantityF = false;
            bool includeTotalQuantityP = false;
            bool includeTotalQuantityF = false;
            bool includeSecondaryQuantityUnit = false;
            bool includeSecondaryQuantityP = false;
            bool includeSecondaryQuantityF = false;
            bool includeConstructionPhase = false;
            bool includeWallNumber = false;
            bool includeSiteNumber = false;
            bool includeAlignmentName = false;
            bool includeBeginStation = false;
            bool includeEndStation = false;
            bool includeLocationDescription = false;
            bool includeOffset = false;
            bool includeSide = false;
            bool includeElementId = false;
            bool includeDesignNotes = false;
            bool includeConstructionRemarks = false;

            // Holds the names of included columns only. Later code uses just its Count, to size
            // the widths array and the title cell's span.
            var reportColumnNames = summaryReportDefinition.ReportColumns.Columns.Where(reportColumn => reportColumn.Include)
                .Select(reportColumn => reportColumn.Name).ToList();

            // One width per included column, filled in definition order by the loop below. That
            // keeps the table's column order the same as the order in which data cells are added
            // later.
            var columnWidthsArray = new float[reportColumnNames.Count];

            int i = 0;

            foreach (var reportColumn in summaryReportDefinition.ReportColumns.Columns)
            {
                if (reportColumn.Include)
                {
                    // float.Parse uses the current culture and throws on an empty or non-numeric
                    // Width, which stops the report. Widths of excluded columns are never parsed.
                    columnWidthsArray[i++] = float.Parse(reportColumn.Width);
                }

                // Copies Include into the flag with the matching name. If a name appears twice,
                // the later entry decides the flag, but each included entry still gets its own
                // width and its own data cell. Names not listed here set no flag.
                if (reportColumn.Name == "Section")
                    includeSection = reportColumn.Include;
                else if (reportColumn.Name == "PayItemNumber")
                    includePayItemNumber = reportColumn.Include;
                else if (reportColumn.Name == "Label")
                    includeLabel = reportColumn.Include;
                else if (reportColumn.Name == "PayItemDescription")
                    includePayItemDescription = reportColumn.Include;
                else if (reportColumn.Name == "MaximumMaintainanceSize")
                    includeMaximumMaintainanceSize = reportColumn.Include;
                else if (reportColumn.Name == "StructureType")
                    includeStructureType = reportColumn.Include;
                else if (reportColumn.Name == "StructureUsage")
                    includeStructureUsage = reportColumn.Include;
                else if (reportColumn.Name == "UnitOfMeasure")
                    includeUnitOfMeasure = reportColumn.Include;
                else if (reportColumn.Name == "WorkZoneSpeed")
                    includeWorkZoneSpeed = reportColumn.Include;
                else if (reportColumn.Name == "TestLevel")
                    includeTestLevel = reportColumn.Include;
                else if (reportColumn.Name == "ExistingTempNew")
                    includeExistingTempNew = reportColumn.Include;
                else if (reportColumn.Name == "NumberRequired")
                    includeNumberRequired = reportColumn.Include;
                else if (reportColumn.Name == "Duration")
                    includeDuration = reportColumn.Include;
                else if (reportColumn.Name == "Frequency")
                    includeFrequency = reportColumn.Include;
                else if (reportColumn.Name == "Length")
                    includeLength = reportColumn.Include;
                else if (reportColumn.Name == "LengthRestriction")
                    includeLengthRestriction = reportColumn.Include;
                else if (reportColumn.Name == "Width")
                    includeWidth = reportColumn.Include;
                else if (reportColumn.Name == "BarrierWidth")
                    includeBarrierWidth = reportColumn.Include;
                else if (reportColumn.Name == "HazardWidth")
                    includeHazardWidth = reportColumn.Include;
                else if (reportColumn.Name == "Thickness")
                    includeThickness = reportColumn.Include;
                else if (reportColumn.Name == "Cycles")
                    includeCycles = reportColumn.Include;
                else if (reportColumn.Name == "AcresPerCycle")
                    includeAcresPerCycle = reportColumn.Include;
                else if (reportColumn.Name == "QuantityP")
                    includeQuantityP = reportColumn.Include;
                else if (reportColumn.Name == "QuantityF")
                    includeQuantityF = reportColumn.Include;
                else if (reportColumn.Name == "TotalQuantityP")
                    includeTotalQuantityP = reportColumn.Include;
                else if (reportColumn.Name == "TotalQuantityF")
                    includeTotalQuantityF = reportColumn.Include;
                else if (reportColumn.Name == "SecondaryQuantityUnit")
                    includeSecondaryQuantityUnit = reportColumn.Include;
                else if (reportColumn.Name == "SecondaryQuantityP")
                    includeSecondaryQuantityP = reportColumn.Include;
                else if (reportColumn.Name == "SecondaryQuantityF")
                    includeSecondaryQuantityF = reportColumn.Include;
                else if (reportColumn.Name == "ConstructionPhase")
                    includeConstructionPhase = reportColumn.Include;
                else if (reportColumn.Name == "WallNumber")
                    includeWallNumber = reportColumn.Include;
                else if (reportColumn.Name == "SiteNumber")
                    includeSiteNumber = reportColumn.Include;
                else if (reportColumn.Name == "AlignmentName")
                    includeAlignmentName = reportColumn.Include;
                else if (reportColumn.Name == "BeginStation")
                    includeBeginStation = reportColumn.Include;
                else if (reportColumn.Name == "EndStation")
                    includeEndStation = reportColumn.Include;
                else if (reportColumn.Name == "LocationDescription")
                    includeLocationDescription = reportColumn.Include;
                else if (reportColumn.Name == "Offset")
                    includeOffset = reportColumn.Include;
                else if (reportColumn.Name == "Side")
                    includeSide = reportColumn.Include;
                else if (reportColumn.Name == "ElementId")
                    includeElementId = reportColumn.Include;
                else if (reportColumn.Name == "DesignNotes")
                    includeDesignNotes = reportColumn.Include;
                else if (reportColumn.Name == "ConstructionRemarks")
                    includeConstructionRemarks = reportColumn.Include;
            }

            // The widths are relative weights, turned into percentages of the table width; for
            // example, widths 2, 1 and 1 become 50%, 25% and 25%. Full width then stretches the
            // table across the page between the side margins.
            Table table = new Table(UnitValue.CreatePercentArray(columnWidthsArray));
            // Asks the layout to keep the whole table on one page when it fits. Cells added with
            // AddHeaderCell repeat at the top of every page the table runs onto.
            table.SetKeepTogether(true);
            table.UseAllAvailableWidth();

            // The title cell spans every included column, so it forms the first header row above
            // all other header cells.
            var summaryReportHeaderTitleCell = new Cell(1, Convert.ToInt32(reportColumnNames.Count));
            summaryReportHeaderTitleCell.Add(new Paragraph(reportTitle));
            summaryReportHeaderTitleCell.SetFont(boldFont);
            summaryReportHeaderTitleCell.SetFontSize(10);
            summaryReportHeaderTitleCell.SetHorizontalAlignment(HorizontalAlignment.CENTER);
            summaryReportHeaderTitleCell.SetVerticalAlignment(VerticalAlignment.MIDDLE);
            summaryReportHeaderTitleCell.SetTextAlignment(TextAlignment.CENTER);
            // Added before the loop, so the title stays the top header row.
            table.AddHeaderCell(summaryReportHeaderTitleCell);

            // A header cell is skipped when the columns under it are all excluded. Group headers
            // (Length, Width, Quantity, TotalQuantity, SecondaryQuantity, Location) stay if any
            // member column is included, and sub-column headers follow their own flag. A header
            // whose name matches none of these tests is always added.
            foreach (var header in summaryReportHeaderDefinition.HeaderCells)
            {
                if (header.Name == "Section" && !includeSection)
                    continue;
                if (header.Name == "PayItemNumber" && !includePayItemNumber)
                    continue;
                if (header.Name == "Label" && !includeLabel)
                    continue;
                if (header.Name == "PayItemDescription" && !includePayItemDescription)
                    continue;
                if (header.Name == "MaximumMaintainanceSize" && !includeMaximumMaintainanceSize)
                    continue;
                if (header.Name == "StructureType" && !includeStructureType)
                    continue;
                if (header.Name == "StructureUsage" && !includeStructureUsage)
                    continue;
                if (header.Name == "UnitOfMeasure" && !includeUnitOfMeasure)
                    continue;
                if (header.Name == "WorkZoneSpeed" && !includeWorkZoneSpeed)
                    continue;
                if (header.Name == "TestLevel" && !includeTestLevel)
                    continue;
                if (header.Name == "ExistingTempNew" && !includeExistingTempNew)
                    continue;
                if (header.Name == "NumberRequired" && !includeNumberRequired)
                    continue;
                if (header.Name == "Duration" && !includeDuration)
                    continue;
                if (header.Name == "Frequency" && !includeFrequency)
                    continue;
                // The Length group header stays as long as either Length or LengthRestriction is
                // included.
                if (header.Name == "Length" && !includeLength && !includeLengthRestriction)
                    continue;
                if (header.Name == "Width" && !includeWidth && !includeBarrierWidth && !includeHazardWidth)
                    continue;
                if (header.Name == "Thickness" && !includeThickness)
                    continue;
                if (header.Name == "Cycles" && !includeCycles)
                    continue;
                // The Quantity group covers AcresPerCycle, QuantityP and QuantityF. Its name
                // matches no column name, so each member's flag is tested separately.
                if (header.Name == "Quantity" && !includeAcresPerCycle && !includeQuantityP && !includeQuantityF)
                    continue;
                if (header.Name == "TotalQuantity" && !includeTotalQuantityP && !includeTotalQuantityF)
                    continue;
                if (header.Name == "SecondaryQuantity" && !includeSecondaryQuantityUnit && !includeSecondaryQuantityP && !includeSecondaryQuantityF)
                    continue;
                if (header.Name == "Location" && !includeConstructionPhase && !includeWallNumber && !includeSiteNumber && !includeAlignmentName && !includeBeginStation && !includeEndStation && !includeLocationDescription && !includeOffset && !includeSide && !includeElementId)
                    continue;
                if (header.Name == "DesignNotes" && !includeDesignNotes)
                    continue;
                if (header.Name == "ConstructionRemarks" && !includeConstructionRemarks)
                    continue;

                // These are second-level header names. LengthFt, WidthFt and ThicknessIn are tied
                // to the Length, Width and Thickness column flags; the other sub-headers share
                // their column's name.
                if (header.Name == "LengthFt" && !includeLength)
                    continue;
                if (header.Name == "LengthRestriction" && !includeLengthRestriction)
                    continue;
                if (header.Name == "WidthFt" && !includeWidth)
                    continue;
                if (header.Name == "BarrierWidth" && !includeBarrierWidth)
                    continue;
                if (header.Name == "HazardWidth" && !includeHazardWidth)
                    continue;
                if (header.Name == "ThicknessIn" && !includeThickness)
                    continue;
                if (header.Name == "AcresPerCycle" && !includeAcresPerCycle)
                    continue;
                if (header.Name == "QuantityP" && !includeQuantityP)
                    continue;
                if (header.Name == "QuantityF" && !includeQuantityF)
                    continue;
                if (header.Name == "TotalQuantityP" && !includeTotalQuantityP)
                    continue;
                if (header.Name == "TotalQuantityF" && !includeTotalQuantityF)
                    continue;
                if (header.Name == "SecondaryQuantityUnit" && !includeSecondaryQuantityUnit)
                    continue;
                if (header.Name == "SecondaryQuantityP" && !includeSecondaryQuantityP)
                    continue;
                if (header.Name == "SecondaryQuantityF" && !includeSecondaryQuantityF)
                    continue;
                if (header.Name == "ConstructionPhase" && !includeConstructionPhase)
                    continue;
                if (header.Name == "WallNumber" && !includeWallNumber)
                    continue;
                if (header.Name == "SiteNumber" && !includeSiteNumber)
                    continue;
                if (header.Name == "AlignmentName" && !includeAlignmentName)
                    continue;
                if (header.Name == "BeginStation" && !includeBeginStation)
                    continue;
                if (header.Name == "EndStation" && !includeEndStation)
                    continue;
                if (header.Name == "LocationDescription" && !includeLocationDescription)
                    continue;
                if (header.Name == "Offset" && !includeOffset)
                    continue;
                if (header.Name == "Side" && !includeSide)
                    continue;
                if (header.Name == "ElementId" && !includeElementId)
                    continue;

                // Spans come from the XML and are converted to int; Convert.ToInt32 throws on text
                // that isn't a whole number.
                int rowSpan = Convert.ToInt32(header.RowSpan);
                int columnSpan = Convert.ToInt32(header.ColumnSpan);

                // A group header's span starts at its XML value and drops by one for each excluded
                // member, so it covers only the remaining sub-columns. Example: Width with
                // ColumnSpan 3 and BarrierWidth excluded ends with span 2, over WidthFt and
                // HazardWidth. The spans only add up to the included column count if each group's
                // XML span equals its number of members. A group with no members left never
                // reaches this point, because it was skipped above.
                if (header.Name == "Length")
                {
                    if (!includeLength) columnSpan--;
                    if (!includeLengthRestriction) columnSpan--;
                }
                else if (header.Name == "Width")
                {
                    if (!includeWidth) columnSpan--;
                    if (!includeBarrierWidth) columnSpan--;
                    if (!includeHazardWidth) columnSpan--;
                }
                else if (header.Name == "Quantity")
                {
                    if (!includeAcresPerCycle) columnSpan--;
                    if (!includeQuantityP) columnSpan--;
                    if (!includeQuantityF) columnSpan--;
                }
                else if (header.Name == "TotalQuantity")
                {
                    if (!includeTotalQuantityP) columnSpan--;
                    if (!includeTotalQuantityF) columnSpan--;
                }
                else if (header.Name == "SecondaryQuantity")
                {
                    if (!includeSecondaryQuantityUnit) columnSpan--;
                    if (!includeSecondaryQuantityP) columnSpan--;
                    if (!includeSecondaryQuantityF) columnSpan--;
                }
                else if (header.Name == "Location")
                {
                    // Location has ten members. If only BeginStation and EndStation are included,
                    // a span of 10 drops to 2.
                    if (!includeConstructionPhase) columnSpan--;
                    if (!includeWallNumber) columnSpan--;
                    if (!includeSiteNumber) columnSpan--;
                    if (!includeAlignmentName) columnSpan--;
                    if (!includeBeginStation) columnSpan--;
                    if (!includeEndStation) columnSpan--;
                    if (!includeLocationDescription) columnSpan--;
                    if (!includeOffset) columnSpan--;
                    if (!includeSide) columnSpan--;
                    if (!includeElementId) columnSpan--;
                }

                // The row span from the XML lets a header cell reach down through more than one
                // header row.
                Cell cell = new Cell(rowSpan, columnSpan);
                cell.Add(new Paragraph(header.Title));
                cell.SetFont(boldFont);
                cell.SetFontSize(10);
                cell.SetHorizontalAlignment(HorizontalAlignment.CENTER);
                cell.SetVerticalAlignment(VerticalAlignment.MIDDLE);
                // Any value other than exactly RIGHT or CENTER, including null or lower-case text,
                // falls back to LEFT.
                if (header.TextAlignment == "RIGHT")
                    cell.SetTextAlignment(TextAlignment.RIGHT);
                else if (header.TextAlignment == "CENTER")
                    cell.SetTextAlignment(TextAlignment.CENTER);
                else
                    cell.SetTextAlignment(TextAlignment.LEFT);
                // Header cells fill header rows left to right in XML order, and each takes the
                // next free slot after the spans placed before it.
                table.AddHeaderCell(cell);
            }

            // These hold the last non-blank primary and secondary units seen, carried from cell to
            // cell and row to row. They start empty and are never reset between rows, so a row
            // with a blank unit formats its quantities with a unit from an earlier row.
            string globalUoM = "";
            string globalSecondaryUoM = "";

            // Each row adds one cell per included column, in definition order, so it fills exactly
            // one table row.
            foreach (var summaryTableData in summaryTableDataList)
            {
                // An included column whose name matches no branch still gets a cell, left empty,
                // which keeps the columns aligned.
                foreach (var reportColumn in summaryReportDefinition.ReportColumns.Columns)
                {
                    if (reportColumn.Include)
                    {
                        string value = "";
                        if (reportColumn.Name == "Section")
                            value = summaryTableData.Section;
                        else if (reportColumn.Name == "PayItemNumber")
                            value = summaryTableData.PayItemNumber;
                        else if (reportColumn.Name == "Label")
                            value = summaryTableData.Label;
                        else if (reportColumn.Name == "PayItemDescription")
                            value = summaryTableData.PayItemDescription;
                        else if (reportColumn.Name == "MaximumMaintainanceSize")
                            value = summaryTableData.MaximumMaintainanceSize;
                        else if (reportColumn.Name == "StructureType")
                            value = summaryTableData.StructureType;
                        else if (reportColumn.Name == "StructureUsage")
                            value = summaryTableData.StructureUsage;
                        else if (reportColumn.Name == "UnitOfMeasure")
                        {
                            // A blank unit leaves the carried unit unchanged, but the cell still
                            // shows the row's own blank value.
                            if (!String.IsNullOrWhiteSpace(summaryTableData.UnitOfMeasure))
                            {
                                globalUoM = summaryTableData.UnitOfMeasure;
                            }

                            value = summaryTableData.UnitOfMeasure;
                        }
                        else if (reportColumn.Name == "WorkZoneSpeed")
                            value = summaryTableData.WorkZoneSpeed;
                        else if (reportColumn.Name == "TestLevel")
                            value = summaryTableData.TestLevel;
                        else if (reportColumn.Name == "ExistingTempNew")
                            value = summaryTableData.ExistingTempNew;
                        else if (reportColumn.Name == "NumberRequired")
                            value = summaryTableData.NumberRequired;
                        else if (reportColumn.Name == "Duration")
                            value = summaryTableData.Duration;
                        else if (reportColumn.Name == "Frequency")
                            value = summaryTableData.Frequency;
                        else if (reportColumn.Name == "Length")
                            value = summaryTableData.Length;
                        else if (reportColumn.Name == "LengthRestriction")
                            value = summaryTableData.LengthRestriction;
                        else if (reportColumn.Name == "Width")
                            value = summaryTableData.Width;
                        else if (reportColumn.Name == "BarrierWidth")
                            value = summaryTableData.BarrierWidth;
                        else if (reportColumn.Name == "HazardWidth")
                            value = summaryTableData.HazardWidth;
                        else if (reportColumn.Name == "Thickness")
                            value = summaryTableData.Thickness;
                        else if (reportColumn.Name == "Cycles")
                            value = summaryTableData.Cycles;
                        else if (reportColumn.Name == "AcresPerCycle")
                            value = summaryTableData.AcresPerCycle;
                        else if (reportColumn.Name == "QuantityP")
                        {
                            // A quantity of zero or less leaves the cell empty. The unit used is
                            // whatever globalUoM holds at this point, so the same row's unit
                            // applies only if the UnitOfMeasure column comes earlier in the
                            // definition.
                            if (summaryTableData.QuantityP > 0.0)
                            {
                                // ExcelUtilities gives the number of decimal places for the unit.
                                // A unit whose type is exactly "Count" shows that many places, and
                                // any other unit shows one more. Example: with 2 places, 12.3456
                                // prints as "12.35" for a Count unit and "12.346" otherwise. The
                                // decimal separator follows the current culture.
                                int decimals = ExcelUtilities.GetNumDecimalPlaces(globalUoM);
                                    
                                if (ExcelUtilities.GetUnitOfMeasureType(globalUoM) == "Count")
                                {
                                    value = Math.Round(summaryTableData.QuantityP, decimals).ToString($"F{decimals}");
                                }
                                else
                                {
                                    value = Math.Round(summaryTableData.QuantityP, decimals+1).ToString($"F{decimals+1}");
                                }
                            }
                        }
                        else if (reportColumn.Name == "QuantityF")
                            value = summaryTableData.QuantityF;
                        else if (reportColumn.Name == "TotalQuantityP")
                        {
                            // The total is stored as text, and text that doesn't parse as a number
                            // leaves the cell empty. Unlike QuantityP, zero and negative totals
                            // are shown, and non-Count units get no extra place; "7.1" with 2
                            // places prints as "7.10".
                            int decimals = ExcelUtilities.GetNumDecimalPlaces(globalUoM);

                            if (Double.TryParse(summaryTableData.TotalQuantityP, out double dresult))
                            {
                                value = Math.Round(dresult, decimals).ToString($"F{decimals}");
                            }
                        }
                        else if (reportColumn.Name == "TotalQuantityF")
                            value = summaryTableData.TotalQuantityF;
                        else if (reportColumn.Name == "SecondaryQuantityUnit")
                        {
                            // Follows the same carrying rule as the primary unit, and feeds the
                            // secondary quantity's formatting below.
                            if (!String.IsNullOrWhiteSpace(summaryTableData.SecondaryQuantityUnit))
                            {
                                globalSecondaryUoM = summaryTableData.SecondaryQuantityUnit;
                            }

                            value = summaryTableData.SecondaryQuantityUnit;
                        }
                        else if (reportColumn.Name == "SecondaryQuantityP")
                        {
                            // Follows the QuantityP rule using the secondary unit: the cell is
                            // empty for zero or less, and non-Count units get one extra decimal
                            // place.
                            if (summaryTableData.SecondaryQuantityP > 0.0)
                            {
                                int decimals = ExcelUtilities.GetNumDecimalPlaces(globalSecondaryUoM);

                                if (ExcelUtilities.GetUnitOfMeasureType(globalSecondaryUoM) == "Count")
                                {
                                    value = Math.Round(summaryTableData.SecondaryQuantityP, decimals).ToString($"F{decimals}");
                                }
                                else
                                {
                                    value = Math.Round(summaryTableData.SecondaryQuantityP, decimals + 1).ToString($"F{decimals + 1}");
                                }
                            }
                        }
                        else if (reportColumn.Name == "SecondaryQuantityF")
                            value = summaryTableData.SecondaryQuantityF;
                        else if (reportColumn.Name == "ConstructionPhase")
                            value = summaryTableData.ConstructionPhase;
                        else if (reportColumn.Name == "WallNumber")
                            value = summaryTableData.WallNumber;
                        else if (reportColumn.Name == "SiteNumber")
                            value = summaryTableData.SiteNumber;
                        else if (reportColumn.Name == "AlignmentName")
                            value = summaryTableData.AlignmentName;
                        else if (reportColumn.Name == "BeginStation")
                            value = summaryTableData.BeginStation;
                        else if (reportColumn.Name == "EndStation")
                            value = summaryTableData.EndStation;
                        else if (reportColumn.Name == "LocationDescription")
                            value = summaryTableData.LocationDescription;
                        else if (reportColumn.Name == "Offset")
                            value = String.Format("{0:0.00}", Convert.ToDouble(summaryTableData.Offset));
                        else if (reportColumn.Name == "Side")
                            value = summaryTableData.Side;
                        else if (reportColumn.Name == "ElementId")
                            value = summaryTableData.ObjectId;
                        else if (reportColumn.Name == "DesignNotes")
                            value = summaryTableData.DesignNotes;
                        else if (reportColumn.Name == "ConstructionRemarks")
                            value = summaryTableData.ConstructionRemarks;

                        // Data cells use the regular font and are marked to stay whole on one
                        // page, not split across a page break.
                        Cell cell = (new Cell()).Add(new Paragraph(value));
                        cell.SetKeepTogether(true);
                        cell.SetFont(normalFont);
                        cell.SetFontSize(10);
                        cell.SetHorizontalAlignment(HorizontalAlignment.CENTER);
                        cell.SetVerticalAlignment(VerticalAlignment.TOP);
                        // Text alignment comes from the column definition, using the same
                        // exact-match RIGHT, CENTER, otherwise LEFT rule as the headers.
                        if (reportColumn.TextAlignment == "RIGHT")
                            cell.SetTextAlignment(TextAlignment.RIGHT);
                        else if (reportColumn.TextAlignment == "CENTER")
                            cell.SetTextAlignment(TextAlignment.CENTER);
                        else
                            cell.SetTextAlignment(TextAlignment.LEFT);
                        table.AddCell(cell);
                    }
                }
            }

            // Adds three more rows with one cell per included column. Every cell is empty except
            // the PayItemNumber cell, which holds "...", so if PayItemNumber is excluded the three
            // rows are fully blank. Unlike data cells, these are always left-aligned and not
            // marked to stay whole.
            for (int j = 0; j < 3; j++)
            {
                foreach (var reportColumn in summaryReportDefinition.ReportColumns.Columns)
                {
                    if (reportColumn.Include)
                    {
                        string value = "";
                        if (reportColumn.Name == "PayItemNumber")
                            value = "...";

                        Cell cell = (new Cell()).Add(new Paragraph(value));
                        cell.SetFont(normalFont);
                        cell.SetFontSize(10);
                        cell.SetHorizontalAlignment(HorizontalAlignment.CENTER);
                        cell.SetVerticalAlignment(VerticalAlignment.TOP);
                        cell.SetTextAlignment(TextAlignment.LEFT);
                        table.AddCell(cell);
                    }
                }
            }

            // The table is added in one piece. Close then lays out any pending content, writes the
            // PDF, and closes the writer and its file.
            document.Add(table);
            document.Close();
        }

        /// <summary>
        /// Makes the project PDF by joining the input files in order, with no bookmarks, signature
        /// page or footer; it just passes its arguments to MergePdfFiles.
        /// </summary>
        public static void CreateProjectPDF(
            List<string> inputFileList,
            string outputFilePath)
        {
            MergePdfFiles(inputFileList, outputFilePath);
        }

        /// <summary>
        /// Copies every page of each input file, in list order, into one new PDF at outputFilePath.
        /// </summary>
        public static void MergePdfFiles(
            List<string> inputFileList,
            string outputFilePath)
        {
            PdfWriter writer = new PdfWriter(outputFilePath);
            PdfDocument pdfDoc = new PdfDocument(writer);

            // Sets up the output's outline (bookmark) tree before any pages are copied in.
            pdfDoc.InitializeOutlines();

            foreach (var inputFilePath in inputFileList)
            {
                // Each source is opened, copied from page 1 through its last page, and closed
                // before the next one, so only one input is open at a time. A file that can't be
                // read throws and stops the merge partway.
                var srcDoc = new PdfDocument(new PdfReader(inputFilePath));

                srcDoc.CopyPagesTo(1, srcDoc.GetNumberOfPages(), pdfDoc);
                srcDoc.Close();
            }


            // Closing writes the merged file and releases it.
            pdfDoc.Close();
        }

        /// <summary>
        /// Works like MergePdfFiles, but adds a top-level bookmark at the first page of each
        /// appended document. An optional signature document goes first, under its own bookmark.
        /// </summary>
        public static void MergePdfFilesWithBookmarks(
            List<string> inputFileList,
            string outputFilePath,
            string signatureFilePath)
        {

            PdfWriter writer = new PdfWriter(outputFilePath);
            PdfDocument pdfDoc = new PdfDocument(writer);

            pdfDoc.InitializeOutlines();

            // GetOutlines(false) returns the output's root outline. Every bookmark below is added
            // directly under it, so they form one flat list in append order.
            PdfOutline root = pdfDoc.GetOutlines(false);

            // Holds the 1-based page number where the next source's first page will land. Example:
            // a 1-page signature file moves it to 2, a 3-page first input is bookmarked at page 2,
            // and the count then becomes 5.
            int pageCount = 1;

            // The signature document is optional. If no file exists at the path, it is skipped and
            // the first input starts at page 1.
            if (File.Exists(signatureFilePath))
            {
                var srcDoc = new PdfDocument(new PdfReader(signatureFilePath));
                srcDoc.CopyPagesTo(1, srcDoc.GetNumberOfPages(), pdfDoc);

                PdfOutline bookmark = root.AddOutline("Signature Page");
                // The destination is the page at the counter. It stays correct only because pages
                // are appended in the same order the counter advances.
                bookmark.AddDestination(PdfExplicitDestination.CreateFit(pdfDoc.GetPage(pageCount)));

                // Move the counter past the pages just copied so the next bookmark points at the
                // right page.
                pageCount += srcDoc.GetNumberOfPages();
                srcDoc.Close();
            }


            foreach (var inputFilePath in inputFileList)
            {
                var srcDoc = new PdfDocument(new PdfReader(inputFilePath));

                // Pages must be copied before GetPage(pageCount) below, because that page doesn't
                // exist in the output until now.
                srcDoc.CopyPagesTo(1, srcDoc.GetNumberOfPages(), pdfDoc);


                // The bookmark title is the file name: the text after the last backslash, with
                // every ".pdf" removed, so a path ending in \Plans\Roadway.pdf gives "Roadway". A
                // path with no backslash keeps all its text, because LastIndexOf returns -1 and
                // the substring starts at 0. The match is case-sensitive, so ".PDF" stays.
                string pdfFilenamedWithoutExtension = inputFilePath.Substring(inputFilePath.LastIndexOf("\\") + 1).Replace(".pdf", "");

                PdfOutline title = root.AddOutline(pdfFilenamedWithoutExtension);
                // CreateFit shows the whole page when the bookmark is followed.
                title.AddDestination(PdfExplicitDestination.CreateFit(pdfDoc.GetPage(pageCount)));

                // Move the counter past this source's pages so the next bookmark lands on its
                // first page.
                pageCount += srcDoc.GetNumberOfPages();
                srcDoc.Close();
            }


            pdfDoc.Close();
        }

        /// <summary>
        /// Stamps a footer on every page of an existing PDF and writes the result to a new file,
        /// using iTextSharp's stamper instead of the iText 7 types above. Each page gets the
        /// current local date and time at the bottom left, and "Page i of N" further right.
        /// </summary>
        public static void AddPageFoooter(string inputFilePath, string outputFilePath)
        {

            // The nested using blocks are disposed in reverse order. The stamper closes first and
            // writes the stamped PDF into the stream, then the stream closes, then the reader.
            using (iTextSharp.text.pdf.PdfReader reader = new iTextSharp.text.pdf.PdfReader(inputFilePath))
            {
                // FileMode.Create overwrites any existing output file, and FileShare.None blocks
                // any other access while it is being written.
                using (System.IO.FileStream fs = new System.IO.FileStream(outputFilePath, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None))
                {
                    using (PdfStamper stamper = new PdfStamper(reader, fs))
                    {
                        int numberOfPages = reader.NumberOfPages;
                        // Helvetica with Windows-1252 encoding; one font object serves both footer
                        // texts on all pages.
                        BaseFont font = BaseFont.CreateFont(BaseFont.HELVETICA, BaseFont.CP1252, BaseFont.EMBEDDED);

                        // iTextSharp numbers pages from 1, so the loop runs from 1 through
                        // numberOfPages inclusive; the total N in "Page i of N" is read once,
                        // before the loop.
                        for (int i = 1; i <= numberOfPages; i++)
                        {
                            // The over-content layer is drawn above the page's existing content,
                            // so the footer stays visible over anything already there.
                            PdfContentByte dateCanvas = stamper.GetOverContent(i);
                            dateCanvas.BeginText();
                            // Puts the text's starting point 20 points in from the left edge and
                            // 20 points up from the bottom edge.
                            dateCanvas.SetTextMatrix(20, 20);
                            dateCanvas.SetFontAndSize(font, 8);
                            // DateTime.Now.ToString() uses the current culture's general format.
                            // It is read separately for each page.
                            dateCanvas.ShowText(System.DateTime.Now.ToString());
                            dateCanvas.EndText();

                            // Builds the page label from the 1-based loop index and the total, for
                            // example "Page 3 of 12".
                            string text = string.Format("Page {0} of {1}", i, numberOfPages);

                            PdfContentByte pageCanvas = stamper.GetOverContent(i);

                            pageCanvas.BeginText();
                            // The page label starts at x=1140 points and runs to the right. On the
                            // 1224-point-wide ledger pages from CreatePdfSummaryReport, that
                            // leaves it 84 points.
                            pageCanvas.SetTextMatrix(1140, 20);
                            pageCanvas.SetFontAndSize(font, 10);
                            pageCanvas.ShowText(text);
                            pageCanvas.EndText();

                        }
                    }
                }
            }

        }

        /// <summary>
        /// Starts a process for the given path through Process.Start. The returned Process is
        /// discarded, and the call doesn't wait for it.
        /// </summary>
        public static void OpenPdfFile(
            string filePath)
        {
            System.Diagnostics.Process.Start(filePath);
        }
    }
}

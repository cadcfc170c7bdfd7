/*
 * Exports every unit to an .xlsx workbook when a menu item is clicked, then opens the saved file.
 * A first pass walks units, subunits and cards to fill a "RebarData" sheet. It writes each card's
 * computed length back to the card and adds each card's weight to its subunit's SumOfTotalWeights.
 * A second pass reads those sums to build a "WeightSummary" sheet, so the two passes must run in
 * this order. The chosen path is kept in saveFileName as the default for the next save, and a
 * second handler just forwards to GenerateReport.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ClosedXML.Excel;
using System.Diagnostics;
using System.Windows.Forms.VisualStyles;
namespace Rebar
{
    partial class MainForm
    {
        /// <summary>
        /// Builds the workbook only after the user picks a path. Every data-sheet write goes
        /// through the shared AddCell, AddFractionCell, AddCellRange, AddTitleCellRange and
        /// AddRowTell helpers, so their formatting applies to all rows.
        /// </summary>
        private void toolStripMenuItem2_Click(object sender, EventArgs e)
        {
            SaveFileDialog saveFileDialog1 = new SaveFileDialog();
            // saveFileName holds the previous save's path without its ".xlsx" ending, so it
            // becomes the proposed name for the next save.
            if (saveFileName != "")
            {
                saveFileDialog1.FileName = saveFileName;
            }
            saveFileDialog1.Filter = "XLSX | *.xlsx";
            // Cancelling the dialog creates no workbook, writes no file and leaves saveFileName
            // unchanged.
            if (saveFileDialog1.ShowDialog() == DialogResult.OK)
            {
                // The using block disposes the workbook once it is saved. The file is opened only
                // after that, from the path on disk.
                using (XLWorkbook workbook = new XLWorkbook())
                {
                    IXLWorksheet worksheet = workbook.Worksheets.Add("RebarData");
                    // row always holds the last row written to. Each new row is reached by
                    // incrementing row first and then writing to it.
                    int row = 1;
                    foreach (var unit in allUnits)
                    {
                        // Units with no subunits, or with no complete cards, get nothing on the
                        // data sheet. The summary sheet below still lists them.
                        if (unit.SubUnits.Count > 0 && CheckIfAnyCardsAreCompleteUnit(unit))
                        {
                            // Conditionally increment the row if it's greater than 4
                            if (row > 4)
                            {
                                // After a unit, row still points at that unit's last written row,
                                // so this step moves past it before the next title is written.
                                // Without it, the title would overwrite that row. For the first
                                // unit, row is 1 and the title goes on row 1.
                                row++;
                            }
                            // Sets the sheet-wide default row height and column width. Repeating
                            // this for each unit applies the same values again.
                            worksheet.RowHeight = 16.5;
                            worksheet.ColumnWidth = 7;
                            AddTitleCellRange(worksheet, unit.Name, row, 1, row, 34);
                            // Column 35, just past the 34 layout columns, gets a tag naming each
                            // row's kind: "unit", "subunit", "Vary1|n", "Vary2" or "row".
                            AddRowTell(worksheet, "unit", row, 35, row, 35);
                            row++;
                            // The header goes on the row after the title, and data rows start
                            // after that.
                            CreateWorksheetHeader(worksheet, row);
                            row++;
                            foreach (var subUnit in unit.SubUnits)
                            {
                                // The weight sum is reset here because the card loop below only
                                // adds to it. Without the reset, each repeated export would add
                                // onto the previous export's total.
                                subUnit.SumOfTotalWeights = 0;
                                // Subunits with no complete cards get no rows, so their sum stays
                                // at the 0 just set.
                                if (CheckIfAnyCardsAreCompleteSubUnit(subUnit))
                                {
                                    row++;
                                    // The subunit label row shows the name and the number required
                                    // in one cell, merged across columns 1–34 with a thin outline,
                                    // left alignment and 10-point text.
                                    worksheet.Cell(row, 1).Value = $"LOCATION {subUnit.Name}            NO. REQUIRED = {subUnit.NumRequired}";
                                    worksheet.Range(row, 1, row, 34).Merge();
                                    worksheet.Range(row, 1, row, 34).Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
                                    worksheet.Range(row, 1, row, 34).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Left);
                                    worksheet.Range(row, 1, row, 34).Style.Font.FontSize = 10;
                                    worksheet.Range(row, 1, row, 34).Style.Font.FontName = "PELTELIN Mono Bold";
                                    AddRowTell(worksheet, "subunit", row, 35, row, 35);
                                    foreach (var rowItem in subUnit.Cards)
                                    {
                                        // Cards typed "Comment" print only their designation, in a
                                        // merged row formatted like the subunit label and tagged
                                        // "subunit". They add no weight.
                                        if (rowItem.BarType == "Comment")
                                        {
                                            row++;
                                            worksheet.Cell(row, 1).Value = $"{rowItem.Designation}";
                                            worksheet.Range(row, 1, row, 34).Merge();
                                            worksheet.Range(row, 1, row, 34).Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
                                            worksheet.Range(row, 1, row, 34).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Left);
                                            worksheet.Range(row, 1, row, 34).Style.Font.FontSize = 10;
                                            worksheet.Range(row, 1, row, 34).Style.Font.FontName = "PELTELIN Mono Bold";
                                            AddRowTell(worksheet, "subunit", row, 35, row, 35);
                                        }
                                        else
                                        {
                                            // The computed length is stored on the card as text
                                            // and then parsed back. Cards at 0 or below produce no
                                            // row and add no weight.
                                            rowItem.TotalLength = CalculateBarLength(rowItem).ToString();
                                            if (Convert.ToDouble(rowItem.TotalLength) > 0)
                                            {
                                                // A card with sets takes two rows: minimum
                                                // dimensions on the first and maximum dimensions on
                                                // the second. A card without sets takes a single
                                                // row.
                                                if (rowItem.NumberOfSets > 0)
                                                {
                                                    row++;
                                                    AddCell(worksheet, rowItem.BarSize.ToString(), row, 1, 0);
                                                    AddCell(worksheet, rowItem.Designation.ToString(), row, 2, 0);
                                                    // In the first row, "Vary" is merged over columns
                                                    // 3–4, where a single-row card shows its total
                                                    // length in feet and inches.
                                                    AddCellRange(worksheet, "Vary", row, 3, row, 4);
                                                    AddCell(worksheet, rowItem.NumberOfBars.ToString(), row, 5, 0);
                                                    AddCell(worksheet, rowItem.BarType.ToString(), row, 6, 0);
                                                    AddCell(worksheet, DropIfZero(rowItem.AStyle.ToString()), row, 7, 0);
                                                    AddCell(worksheet, DropIfZero(rowItem.GStyle.ToString()), row, 8, 0);
                                                    // Each dimension fills three columns: feet, inches,
                                                    // then a fraction cell. B uses columns 9–11, C uses
                                                    // 12–14, D uses 15–17, E uses 18–20 and F uses
                                                    // 21–23. Each call gets the dimension's blank flag.
                                                    string BFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.BLength, rowItem.isBlankB, "feet");
                                                    string BInches = GetFeetInchesOrFractionsBasedOnType(rowItem.BLength, rowItem.isBlankB, "inches");
                                                    string BFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.BLength, rowItem.isBlankB, "fractions");
                                                    AddCell(worksheet, BFeet, row, 9, 0);
                                                    AddCell(worksheet, BInches, row, 10, 0);
                                                    AddFractionCell(worksheet, BFractions, row, 11);
                                                    string CFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.CLength, rowItem.isBlankC, "feet");
                                                    string CInches = GetFeetInchesOrFractionsBasedOnType(rowItem.CLength, rowItem.isBlankC, "inches");
                                                    string CFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.CLength, rowItem.isBlankC, "fractions");
                                                    AddCell(worksheet, CFeet, row, 12, 0);
                                                    AddCell(worksheet, CInches, row, 13, 0);
                                                    AddFractionCell(worksheet, CFractions, row, 14);
                                                    string DFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.DLength, rowItem.isBlankD, "feet");
                                                    string DInches = GetFeetInchesOrFractionsBasedOnType(rowItem.DLength, rowItem.isBlankD, "inches");
                                                    string DFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.DLength, rowItem.isBlankD, "fractions");
                                                    AddCell(worksheet, DFeet, row, 15, 0);
                                                    AddCell(worksheet, DInches, row, 16, 0);
                                                    AddFractionCell(worksheet, DFractions, row, 17);
                                                    string EFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.ELength, rowItem.isBlankE, "feet");
                                                    string EInches = GetFeetInchesOrFractionsBasedOnType(rowItem.ELength, rowItem.isBlankE, "inches");
                                                    string EFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.ELength, rowItem.isBlankE, "fractions");
                                                    AddCell(worksheet, EFeet, row, 18, 0);
                                                    AddCell(worksheet, EInches, row, 19, 0);
                                                    AddFractionCell(worksheet, EFractions, row, 20);
                                                    string FFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.FLength, rowItem.isBlankF, "feet");
                                                    string FInches = GetFeetInchesOrFractionsBasedOnType(rowItem.FLength, rowItem.isBlankF, "inches");
                                                    string FFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.FLength, rowItem.isBlankF, "fractions");
                                                    AddCell(worksheet, FFeet, row, 21, 0);
                                                    AddCell(worksheet, FInches, row, 22, 0);
                                                    AddFractionCell(worksheet, FFractions, row, 23);
                                                    // Varying cards write no H, J, K, N or O values, so
                                                    // columns 24–34 are filled with empty cells to keep
                                                    // the row's formatting uniform.
                                                    for (int fff = 24; fff < 35; fff++)
                                                    {
                                                        AddCell(worksheet, $"", row, fff, 0);
                                                    }
                                                    // The tag carries the set count after the bar. For
                                                    // example, 3 sets gives "Vary1|3".
                                                    AddRowTell(worksheet, $"Vary1|{rowItem.NumberOfSets.ToString()}", row, 35, row, 35);
                                                    // The second row of a varying card holds the total
                                                    // length and the maximum value of each dimension.
                                                    row++;
                                                    AddCell(worksheet, "", row, 1, 0);
                                                    AddCell(worksheet, "", row, 2, 0);
                                                    // The total length goes in columns 3–4, the cells
                                                    // that hold "Vary" on the row above.
                                                    AddCell(worksheet, CalculateTotalLengthInFeet(rowItem), row, 3, 0);
                                                    AddCell(worksheet, CalculateTotalLengthInInches(rowItem), row, 4, 0);
                                                    // The bar count on this row is written as "0", so
                                                    // the number of bars appears only on the first row.
                                                    AddCell(worksheet, "0", row, 5, 0);
                                                    AddCell(worksheet, rowItem.BarType.ToString(), row, 6, 0);
                                                    AddCell(worksheet, "", row, 7, 0);
                                                    AddCell(worksheet, "", row, 8, 0);
                                                    // All maximum values are computed first and then
                                                    // written to the same columns as the matching
                                                    // minimum values above.
                                                    string BFeet1 = GetFeetInchesOrFractionsBasedOnType(rowItem.BMax, rowItem.isBlankBMax, "feet");
                                                    string BInches1 = GetFeetInchesOrFractionsBasedOnType(rowItem.BMax, rowItem.isBlankBMax, "inches");
                                                    string BFractions1 = GetFeetInchesOrFractionsBasedOnType(rowItem.BMax, rowItem.isBlankBMax, "fractions");
                                                    string CFeet1 = GetFeetInchesOrFractionsBasedOnType(rowItem.CMax, rowItem.isBlankCMax, "feet");
                                                    string CInches1 = GetFeetInchesOrFractionsBasedOnType(rowItem.CMax, rowItem.isBlankCMax, "inches");
                                                    string CFractions1 = GetFeetInchesOrFractionsBasedOnType(rowItem.CMax, rowItem.isBlankCMax, "fractions");
                                                    string DFeet1 = GetFeetInchesOrFractionsBasedOnType(rowItem.DMax, rowItem.isBlankDMax, "feet");
                                                    string DInches1 = GetFeetInchesOrFractionsBasedOnType(rowItem.DMax, rowItem.isBlankDMax, "inches");
                                                    string DFractions1 = GetFeetInchesOrFractionsBasedOnType(rowItem.DMax, rowItem.isBlankDMax, "fractions");
                                                    string EFeet1 = GetFeetInchesOrFractionsBasedOnType(rowItem.EMax, rowItem.isBlankEMax, "feet");
                                                    string EInches1 = GetFeetInchesOrFractionsBasedOnType(rowItem.EMax, rowItem.isBlankEMax, "inches");
                                                    string EFractions1 = GetFeetInchesOrFractionsBasedOnType(rowItem.EMax, rowItem.isBlankEMax, "fractions");
                                                    string FFeet1 = GetFeetInchesOrFractionsBasedOnType(rowItem.FMax, rowItem.isBlankFMax, "feet");
                                                    string FInches1 = GetFeetInchesOrFractionsBasedOnType(rowItem.FMax, rowItem.isBlankFMax, "inches");
                                                    string FFractions1 = GetFeetInchesOrFractionsBasedOnType(rowItem.FMax, rowItem.isBlankFMax, "fractions");
                                                    AddCell(worksheet, BFeet1, row, 9, 0);
                                                    AddCell(worksheet, BInches1, row, 10, 0);
                                                    AddFractionCell(worksheet, BFractions1, row, 11);
                                                    AddCell(worksheet, CFeet1, row, 12, 0);
                                                    AddCell(worksheet, CInches1, row, 13, 0);
                                                    AddFractionCell(worksheet, CFractions1, row, 14);
                                                    AddCell(worksheet, DFeet1, row, 15, 0);
                                                    AddCell(worksheet, DInches1, row, 16, 0);
                                                    AddFractionCell(worksheet, DFractions1, row, 17);
                                                    AddCell(worksheet, EFeet1, row, 18, 0);
                                                    AddCell(worksheet, EInches1, row, 19, 0);
                                                    AddFractionCell(worksheet, EFractions1, row, 20);
                                                    AddCell(worksheet, FFeet1, row, 21, 0);
                                                    AddCell(worksheet, FInches1, row, 22, 0);
                                                    AddFractionCell(worksheet, FFractions1, row, 23);
                                                    for (int fff = 24; fff < 35; fff++)
                                                    {
                                                        AddCell(worksheet, $"", row, fff, 0);
                                                    }
                                                    // "Vary2" marks this as the second row of the pair;
                                                    // it has no count.
                                                    AddRowTell(worksheet, $"Vary2", row, 35, row, 35);
                                                    // The weight uses the card's total length. For
                                                    // example, 10 ft 6 in gives 10 + 6/12 = 10.5 ft;
                                                    // with 4 bars that is 42 ft, which is then
                                                    // multiplied by the bar size's weight per foot. Here
                                                    // the bar count, not the set count, scales the
                                                    // length.
                                                    double ft = Convert.ToDouble(CalculateTotalLengthInFeet(rowItem));
                                                    double inches = Convert.ToDouble(CalculateTotalLengthInInches(rowItem));
                                                    double totalFeet = ft + (inches / 12.0);
                                                    double totalLength = totalFeet * rowItem.NumberOfBars;
                                                    double totalBarWeight = totalLength * GetWeightByFootFromBarSize(rowItem.BarSize);
                                                    subUnit.SumOfTotalWeights += totalBarWeight;
                                                }
                                                else
                                                {
                                                    // A single-row card puts its total length directly
                                                    // in columns 3–4 and its bar count in column 5.
                                                    row++;
                                                    AddCell(worksheet, rowItem.BarSize.ToString(), row, 1, 0);
                                                    AddCell(worksheet, rowItem.Designation.ToString(), row, 2, 0);
                                                    AddCell(worksheet, CalculateTotalLengthInFeet(rowItem), row, 3, 0);
                                                    AddCell(worksheet, CalculateTotalLengthInInches(rowItem), row, 4, 0);
                                                    AddCell(worksheet, rowItem.NumberOfBars.ToString(), row, 5, 0);
                                                    AddCell(worksheet, rowItem.BarType.ToString(), row, 6, 0);
                                                    AddCell(worksheet, DropIfZero(rowItem.AStyle.ToString()), row, 7, 0);
                                                    AddCell(worksheet, DropIfZero(rowItem.GStyle.ToString()), row, 8, 0);
                                                    string BFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.BLength, rowItem.isBlankB, "feet");
                                                    string BInches = GetFeetInchesOrFractionsBasedOnType(rowItem.BLength, rowItem.isBlankB, "inches");
                                                    string BFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.BLength, rowItem.isBlankB, "fractions");
                                                    AddCell(worksheet, BFeet, row, 9, 0);
                                                    AddCell(worksheet, BInches, row, 10, 0);
                                                    AddFractionCell(worksheet, BFractions, row, 11);
                                                    string CFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.CLength, rowItem.isBlankC, "feet");
                                                    string CInches = GetFeetInchesOrFractionsBasedOnType(rowItem.CLength, rowItem.isBlankC, "inches");
                                                    string CFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.CLength, rowItem.isBlankC, "fractions");
                                                    AddCell(worksheet, CFeet, row, 12, 0);
                                                    AddCell(worksheet, CInches, row, 13, 0);
                                                    AddFractionCell(worksheet, CFractions, row, 14);
                                                    string DFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.DLength, rowItem.isBlankD, "feet");
                                                    string DInches = GetFeetInchesOrFractionsBasedOnType(rowItem.DLength, rowItem.isBlankD, "inches");
                                                    string DFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.DLength, rowItem.isBlankD, "fractions");
                                                    AddCell(worksheet, DFeet, row, 15, 0);
                                                    AddCell(worksheet, DInches, row, 16, 0);
                                                    AddFractionCell(worksheet, DFractions, row, 17);
                                                    string EFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.ELength, rowItem.isBlankE, "feet");
                                                    string EInches = GetFeetInchesOrFractionsBasedOnType(rowItem.ELength, rowItem.isBlankE, "inches");
                                                    string EFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.ELength, rowItem.isBlankE, "fractions");
                                                    AddCell(worksheet, EFeet, row, 18, 0);
                                                    AddCell(worksheet, EInches, row, 19, 0);
                                                    AddFractionCell(worksheet, EFractions, row, 20);
                                                    string FFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.FLength, rowItem.isBlankF, "feet");
                                                    string FInches = GetFeetInchesOrFractionsBasedOnType(rowItem.FLength, rowItem.isBlankF, "inches");
                                                    string FFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.FLength, rowItem.isBlankF, "fractions");
                                                    AddCell(worksheet, FFeet, row, 21, 0);
                                                    AddCell(worksheet, FInches, row, 22, 0);
                                                    AddFractionCell(worksheet, FFractions, row, 23);
                                                    // H, J and K follow the same feet, inches and
                                                    // fraction pattern in columns 24–26, 27–29 and
                                                    // 30–32.
                                                    string HFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.HLength, rowItem.isBlankH, "feet");
                                                    string HInches = GetFeetInchesOrFractionsBasedOnType(rowItem.HLength, rowItem.isBlankH, "inches");
                                                    string HFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.HLength, rowItem.isBlankH, "fractions");
                                                    AddCell(worksheet, HFeet, row, 24, 0);
                                                    AddCell(worksheet, HInches, row, 25, 0);
                                                    AddFractionCell(worksheet, HFractions, row, 26);
                                                    string JFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.JLength, rowItem.isBlankJ, "feet");
                                                    string JInches = GetFeetInchesOrFractionsBasedOnType(rowItem.JLength, rowItem.isBlankJ, "inches");
                                                    string JFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.JLength, rowItem.isBlankJ, "fractions");
                                                    AddCell(worksheet, JFeet, row, 27, 0);
                                                    AddCell(worksheet, JInches, row, 28, 0);
                                                    AddFractionCell(worksheet, JFractions, row, 29);
                                                    string KFeet = GetFeetInchesOrFractionsBasedOnType(rowItem.KLength, rowItem.isBlankK, "feet");
                                                    string KInches = GetFeetInchesOrFractionsBasedOnType(rowItem.KLength, rowItem.isBlankK, "inches");
                                                    string KFractions = GetFeetInchesOrFractionsBasedOnType(rowItem.KLength, rowItem.isBlankK, "fractions");
                                                    AddCell(worksheet, KFeet, row, 30, 0);
                                                    AddCell(worksheet, KInches, row, 31, 0);
                                                    AddFractionCell(worksheet, KFractions, row, 32);
                                                    // N and O each take one column, 33 and 34, passed
                                                    // through DropIfZero rather than split into feet and
                                                    // inches.
                                                    AddCell(worksheet, DropIfZero(rowItem.NLength.ToString()), row, 33, 0);
                                                    AddCell(worksheet, DropIfZero(rowItem.OLength.ToString()), row, 34, 0);
                                                    AddRowTell(worksheet, "row", row, 35, row, 35);
                                                    // The weight is computed the same way as for a
                                                    // varying card: total feet times bar count times
                                                    // weight per foot, added to the subunit's sum.
                                                    double ft = Convert.ToDouble(CalculateTotalLengthInFeet(rowItem));
                                                    double inches = Convert.ToDouble(CalculateTotalLengthInInches(rowItem));
                                                    double totalFeet = ft + (inches / 12.0);
                                                    double totalLength = totalFeet * rowItem.NumberOfBars;
                                                    double totalBarWeight = totalLength * GetWeightByFootFromBarSize(rowItem.BarSize);
                                                    subUnit.SumOfTotalWeights += totalBarWeight;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                            // Redrawn after each unit with row 1 as the top, so after the last
                            // unit the thick outline encloses everything written in columns 1–34.
                            // The column-35 tags stay outside it.
                            worksheet.Range(1, 1, row, 34).Style.Border.OutsideBorder = XLBorderStyleValues.Thick;
                        }
                    }
                    // The summary needs every SumOfTotalWeights already filled in by the data pass
                    // above.
                    IXLWorksheet worksheet1 = workbook.Worksheets.Add("WeightSummary");
                    // rr is the summary sheet's own row counter, separate from row.
                    int rr = 1;
                    // This loop covers every unit, including those the data sheet skipped.
                    foreach (var unit in allUnits)
                    {
                        // sumOfSums collects this unit's total weight, reset for each unit.
                        double sumOfSums = 0;
                        worksheet1.Cell(rr, 1).Value = unit.Name;
                        worksheet1.Cell(rr, 1).Style.Font.Bold = true;
                        worksheet1.Cell(rr, 1).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        worksheet1.Cell(rr, 2).Value = "Per Subunit";
                        worksheet1.Cell(rr, 2).Style.Font.Bold = true;
                        worksheet1.Cell(rr, 2).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        worksheet1.Cell(rr, 3).Value = "No of Subunits";
                        worksheet1.Cell(rr, 3).Style.Font.Bold = true;
                        worksheet1.Cell(rr, 3).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        worksheet1.Cell(rr, 4).Value = "Total";
                        worksheet1.Cell(rr, 4).Style.Font.Bold = true;
                        worksheet1.Cell(rr, 4).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        // Each unit block starts with a bold, centred header row followed by a
                        // units row showing "LBS" above the weight columns.
                        rr++;
                        worksheet1.Cell(rr, 1).Value = "";
                        worksheet1.Cell(rr, 2).Value = "LBS";
                        worksheet1.Cell(rr, 2).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        worksheet1.Cell(rr, 3).Value = "";
                        worksheet1.Cell(rr, 4).Value = "LBS";
                        worksheet1.Cell(rr, 4).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        rr++;
                        foreach (var subUnit in unit.SubUnits)
                        {
                            worksheet1.Cell(rr, 1).Value = subUnit.Name;
                            // Weights are shown rounded to whole pounds with Math.Round's default
                            // midpoint-to-even rule.
                            worksheet1.Cell(rr, 2).Value = Math.Round(subUnit.SumOfTotalWeights, 0);
                            worksheet1.Cell(rr, 3).Value = subUnit.NumRequired;
                            worksheet1.Cell(rr, 4).Value = Math.Round((subUnit.NumRequired * subUnit.SumOfTotalWeights), 0);
                            // The unit total adds the unrounded products. For example, 120.4 × 3 =
                            // 361.2 and 80.6 × 2 = 161.2 show as 361 and 161, but the total is
                            // 522.4, shown as 522.
                            sumOfSums += (subUnit.NumRequired * subUnit.SumOfTotalWeights);
                            rr++;
                        }
                        worksheet1.Cell(rr, 1).Value = "Total Weight:";
                        worksheet1.Cell(rr, 1).Style.Font.Bold = true;
                        worksheet1.Cell(rr, 4).Value = Math.Round(sumOfSums, 0);
                        worksheet1.Cell(rr, 4).Style.Font.Bold = true;
                        // Adding 2 leaves one empty row between unit blocks.
                        rr += 2;
                    }
                    // Only columns 1–4 are auto-sized, because the summary writes nothing beyond
                    // column 4.
                    for (int p = 1; p < 5; p++)
                    {
                        worksheet1.Column(p).AdjustToContents();
                    }
                    try
                    {
                        // If saving fails, the message is shown and the method returns. The file
                        // is not opened and saveFileName keeps its old value.
                        workbook.SaveAs(saveFileDialog1.FileName);
                        // Replace removes every ".xlsx" in the path. For example, "job.xlsx"
                        // becomes "job".
                        saveFileName = saveFileDialog1.FileName.Replace(".xlsx", "");
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(ex.Message);
                        return;
                    }
                }
                // Reached only after a successful save. The saved path is handed to Process.Start
                // to open it.
                Process.Start(saveFileDialog1.FileName);
            }
        }
        private void compatibleToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Passes the fixed argument "Current" to GenerateReport and does nothing else.
            GenerateReport("Current");

        }
    }
}

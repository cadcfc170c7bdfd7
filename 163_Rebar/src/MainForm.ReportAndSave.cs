/*
 * Implements the main form's File-menu actions and the unit tree's drag-and-drop: exporting all
 * units to a two-sheet Excel workbook, saving and loading the whole allUnits list as XML,
 * resetting to one default unit, and moving subunits between units. allUnits is the shared model
 * that every handler reads or replaces. saveFileName keeps the last chosen path without its
 * extension so each file dialog can prefill it, and changes decides whether load and clear first
 * offer to save. In the report, the detail sheet must be written before the summary sheet, because
 * writing it recomputes the SumOfTotalWeights of the subunits it visits, which the summary then
 * reads.
 */
using ClosedXML.Excel;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Serialization;
namespace Rebar
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Asks for an .xlsx path, then writes sheet RebarData with one titled block per unit that
        /// has a complete card and sheet WeightSummary with per-subunit and per-unit weights. It
        /// then saves the workbook and opens the file. Cancelling the dialog writes and opens
        /// nothing. countrows is the single running row cursor for RebarData; after each location
        /// or card row it names the last row written.
        /// </summary>
        private void GenerateReport(string version)
        {
            SaveFileDialog report = new SaveFileDialog();
            // saveFileName is kept without its extension; an empty value leaves the dialog's name
            // blank, otherwise the dialog opens on that base name.
            if(saveFileName != "")
            {
                report.FileName = saveFileName;
            }
            report.Filter = "XLSX | *.xlsx";

            if (report.ShowDialog() == DialogResult.OK)
            {
                // The workbook is disposed at the end of this block; the file on disk is only
                // produced by SaveAs further down.
                using (var wb = new XLWorkbook())
                {
                    var ws = wb.Worksheets.Add("RebarData");
                    // The first unit's title goes on row 1; the countrows > 4 test below keeps
                    // this first title from being pushed down.
                    int countrows = 1;

                    foreach (Unit i in allUnits)
                    {
                        if (i.SubUnits.Count > 0)
                        {
                            // Units for which CheckIfAnyCardsAreCompleteUnit returns false produce
                            // no rows, and their subunits' weights are not reset here.
                            if(CheckIfAnyCardsAreCompleteUnit(i))
                            {
                                // After a previous block, countrows names its last written row, so
                                // adding 1 puts the next unit's title on a fresh row instead of
                                // over that row. Example: the first unit ends with a card on row
                                // 12, so countrows becomes 13 and the second title goes on row 13.
                                // For the first unit countrows is still 1, an unwritten row, so no
                                // step is taken.
                                if (countrows > 4)
                                {
                                    countrows += 1;
                                }

                                // Sets the sheet-wide default row height and column width; this is
                                // repeated for each unit with the same values.
                                ws.RowHeight = 16.5;
                                ws.ColumnWidth = 7;

                                // The title spans columns 1 to 34, the full width used by the card
                                // columns below.
                                AddTitleCellRange(ws, i.Name, countrows, 1, countrows, 34);
                                countrows++;

                                // Each location row increments countrows before writing, so the
                                // first location lands two rows below the row passed here.
                                CreateWorksheetHeader(ws, countrows);
                                countrows++;

                                foreach (SubUnit j in i.SubUnits)
                                {
                                    // Resets the accumulator before this report adds card weights,
                                    // so running the report again does not double the totals. The
                                    // summary sheet reads this field afterwards, and subunits with
                                    // no complete card stay at 0.
                                    j.SumOfTotalWeights = 0;

                                    if (CheckIfAnyCardsAreCompleteSubUnit(j))
                                    {
                                        countrows++;
                                        // Location heading row, merged across all 34 columns with
                                        // a thin outline, left alignment and a 10-point font.
                                        // Example: a subunit named P1 with NumRequired 4 gives
                                        // LOCATION P1, the spacing, then NO. REQUIRED = 4.
                                        ws.Cell(countrows, 1).Value = "LOCATION " + j.Name + "            NO. REQUIRED = " + j.NumRequired.ToString();
                                        ws.Range(countrows, 1, countrows, 34).Merge();
                                        ws.Range(countrows, 1, countrows, 34).Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
                                        ws.Range(countrows, 1, countrows, 34).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Left);
                                        ws.Range(countrows, 1, countrows, 34).Style.Font.FontSize = 10;
                                        ws.Range(countrows, 1, countrows, 34).Style.Font.FontName = "PELTELIN Mono Bold";

                                        foreach (Card k in j.Cards)
                                        {
                                            // A card whose BarType is Comment becomes a free-text
                                            // row holding only its Designation; its length is
                                            // never calculated and it adds no weight.
                                            if (k.BarType == "Comment")
                                            {
                                                countrows++;
                                                ws.Cell(countrows, 1).Value = k.Designation;
                                                ws.Range(countrows, 1, countrows, 34).Merge();
                                                ws.Range(countrows, 1, countrows, 34).Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
                                                ws.Range(countrows, 1, countrows, 34).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Left);
                                                ws.Range(countrows, 1, countrows, 34).Style.Font.FontSize = 10;
                                                ws.Range(countrows, 1, countrows, 34).Style.Font.FontName = "PELTELIN Mono Bold";
                                            }
                                            else
                                            {
                                                // The result of CalculateBarLength is stored back on
                                                // the card as text, so producing a report changes
                                                // the card's TotalLength.
                                                k.TotalLength = CalculateBarLength(k).ToString();

                                                if (Convert.ToDouble(k.TotalLength) > 0)
                                                {
                                                    // Cards with at least one set use a two-row layout:
                                                    // lengths on the first row, maximum values on the
                                                    // second. All other cards, including those with zero
                                                    // or negative sets, use the single-row layout in the
                                                    // else branch.
                                                    if (k.NumberOfSets > 0)
                                                    {
                                                        countrows++;

                                                        // Bar size, designation, type and the A and G style
                                                        // columns are written through AddCellMergedVertical,
                                                        // and DropIfZero receives the text form of each
                                                        // style value. Columns 3 and 5 are filled later
                                                        // through countrows - 1, while the dimension columns
                                                        // get separate cells on each of the two rows.
                                                        AddCellMergedVertical(ws, k.BarSize.ToString(), countrows, 1, 0);
                                                        AddCellMergedVertical(ws, k.Designation.ToString(), countrows, 2, 0);
                                                        AddCellMergedVertical(ws, k.BarType.ToString(), countrows, 6, 0);
                                                        AddCellMergedVertical(ws, DropIfZero(k.AStyle.ToString()), countrows, 7, 0);
                                                        AddCellMergedVertical(ws, DropIfZero(k.GStyle.ToString()), countrows, 8, 0);

                                                        // Each lettered dimension is split into three cells,
                                                        // feet, inches and fraction, by asking
                                                        // GetFeetInchesOrFractionsBasedOnType for one part
                                                        // at a time together with that dimension's isBlank
                                                        // flag. Column layout: B 9–11, C 12–14, D 15–17, E
                                                        // 18–20, F 21–23, H 24–26, J 27–29, K 30–32.
                                                        string firstValueOfB = GetFeetInchesOrFractionsBasedOnType(k.BLength, k.isBlankB, "feet");
                                                        string secondValueOfB = GetFeetInchesOrFractionsBasedOnType(k.BLength, k.isBlankB, "inches");
                                                        string thirdValueOfB = GetFeetInchesOrFractionsBasedOnType(k.BLength, k.isBlankB, "fractions");

                                                        AddCell(ws, firstValueOfB, countrows, 9, 0);
                                                        AddCell(ws, secondValueOfB, countrows, 10, 0);
                                                        // The fraction part always goes through
                                                        // AddFractionCell instead of AddCell.
                                                        AddFractionCell(ws, thirdValueOfB, countrows, 11);

                                                        string firstValueOfC = GetFeetInchesOrFractionsBasedOnType(k.CLength, k.isBlankC, "feet");
                                                        string secondValueOfC = GetFeetInchesOrFractionsBasedOnType(k.CLength, k.isBlankC, "inches");
                                                        string thirdValueOfC = GetFeetInchesOrFractionsBasedOnType(k.CLength, k.isBlankC, "fractions");

                                                        AddCell(ws, firstValueOfC, countrows, 12, 0);
                                                        AddCell(ws, secondValueOfC, countrows, 13, 0);
                                                        AddFractionCell(ws, thirdValueOfC, countrows, 14);

                                                        string firstValueOfD = GetFeetInchesOrFractionsBasedOnType(k.DLength, k.isBlankD, "feet");
                                                        string secondValueOfD = GetFeetInchesOrFractionsBasedOnType(k.DLength, k.isBlankD, "inches");
                                                        string thirdValueOfD = GetFeetInchesOrFractionsBasedOnType(k.DLength, k.isBlankD, "fractions");

                                                        AddCell(ws, firstValueOfD, countrows, 15, 0);
                                                        AddCell(ws, secondValueOfD, countrows, 16, 0);
                                                        AddFractionCell(ws, thirdValueOfD, countrows, 17);

                                                        string firstValueOfE = GetFeetInchesOrFractionsBasedOnType(k.ELength, k.isBlankE, "feet");
                                                        string secondValueOfE = GetFeetInchesOrFractionsBasedOnType(k.ELength, k.isBlankE, "inches");
                                                        string thirdValueOfE = GetFeetInchesOrFractionsBasedOnType(k.ELength, k.isBlankE, "fractions");

                                                        AddCell(ws, firstValueOfE, countrows, 18, 0);
                                                        AddCell(ws, secondValueOfE, countrows, 19, 0);
                                                        AddFractionCell(ws, thirdValueOfE, countrows, 20);

                                                        string firstValueOfF = GetFeetInchesOrFractionsBasedOnType(k.FLength, k.isBlankF, "feet");
                                                        string secondValueOfF = GetFeetInchesOrFractionsBasedOnType(k.FLength, k.isBlankF, "inches");
                                                        string thirdValueOfF = GetFeetInchesOrFractionsBasedOnType(k.FLength, k.isBlankF, "fractions");

                                                        AddCell(ws, firstValueOfF, countrows, 21, 0);
                                                        AddCell(ws, secondValueOfF, countrows, 22, 0);
                                                        AddFractionCell(ws, thirdValueOfF, countrows, 23);

                                                        string firstValueOfH = GetFeetInchesOrFractionsBasedOnType(k.HLength, k.isBlankH, "feet");
                                                        string secondValueOfH = GetFeetInchesOrFractionsBasedOnType(k.HLength, k.isBlankH, "inches");
                                                        string thirdValueOfH = GetFeetInchesOrFractionsBasedOnType(k.HLength, k.isBlankH, "fractions");

                                                        AddCell(ws, firstValueOfH, countrows, 24, 0);
                                                        AddCell(ws, secondValueOfH, countrows, 25, 0);
                                                        AddFractionCell(ws, thirdValueOfH, countrows, 26);

                                                        string firstValueOfJ = GetFeetInchesOrFractionsBasedOnType(k.JLength, k.isBlankJ, "feet");
                                                        string secondValueOfJ = GetFeetInchesOrFractionsBasedOnType(k.JLength, k.isBlankJ, "inches");
                                                        string thirdValueOfJ = GetFeetInchesOrFractionsBasedOnType(k.JLength, k.isBlankJ, "fractions");

                                                        AddCell(ws, firstValueOfJ, countrows, 27, 0);
                                                        AddCell(ws, secondValueOfJ, countrows, 28, 0);
                                                        AddFractionCell(ws, thirdValueOfJ, countrows, 29);

                                                        string firstValueOfK = GetFeetInchesOrFractionsBasedOnType(k.KLength, k.isBlankK, "feet");
                                                        string secondValueOfK = GetFeetInchesOrFractionsBasedOnType(k.KLength, k.isBlankK, "inches");
                                                        string thirdValueOfK = GetFeetInchesOrFractionsBasedOnType(k.KLength, k.isBlankK, "fractions");

                                                        AddCell(ws, firstValueOfK, countrows, 30, 0);
                                                        AddCell(ws, secondValueOfK, countrows, 31, 0);
                                                        AddFractionCell(ws, thirdValueOfK, countrows, 32);

                                                        // N and O each take a single cell (columns 33 and
                                                        // 34) and pass through DropIfZero instead of being
                                                        // split into feet, inches and fraction.
                                                        string firstValueOfN = DropIfZero(k.NLength.ToString());
                                                        string secondValueOfO = DropIfZero(k.OLength.ToString());

                                                        AddCell(ws, firstValueOfN, countrows, 33, 0);
                                                        AddCell(ws, secondValueOfO, countrows, 34, 0);

                                                        // Moves to the card's second row; from here on,
                                                        // countrows - 1 addresses the first row.
                                                        countrows++;

                                                        // Builds the VARY cell in column 3 of the first row
                                                        // from the total length in feet and inches. The feet
                                                        // text is parsed with Convert.ToInt32, which throws
                                                        // on text that is not a whole number. Feet from 0 to
                                                        // 9 and from 10 to 99 both get five spaces before
                                                        // the inches; any other value, 100 and up or
                                                        // negative, gets four spaces and a trailing space.
                                                        // Example: feet 12 and inches 6 give VARY, a line
                                                        // break, then 12, five spaces and 6.
                                                        if (Convert.ToInt32(CalculateTotalLengthInFeet(k)) > -1 && Convert.ToInt32(CalculateTotalLengthInFeet(k)) < 10)
                                                        {
                                                            AddCellBoth(ws, "VARY" + Environment.NewLine + CalculateTotalLengthInFeet(k) + "     " + CalculateTotalLengthInInches(k), countrows -1, 3, 0);
                                                        }
                                                        else if (Convert.ToInt32(CalculateTotalLengthInFeet(k)) > 9 && Convert.ToInt32(CalculateTotalLengthInFeet(k)) < 100)
                                                        {
                                                            AddCellBoth(ws, "VARY" + Environment.NewLine + CalculateTotalLengthInFeet(k) + "     " + CalculateTotalLengthInInches(k), countrows - 1, 3, 0);
                                                        }
                                                        else
                                                        {
                                                            AddCellBoth(ws, "VARY" + Environment.NewLine + CalculateTotalLengthInFeet(k) + "    " + CalculateTotalLengthInInches(k) + " ", countrows - 1, 3, 0);
                                                        }

                                                        // Column 5 of the first row shows the set count and
                                                        // the bars per set, with SET singular only for
                                                        // exactly one set. Example: NumberOfSets 3 and
                                                        // NumberOfBars 6 give 3 SETS, a line break, then OF
                                                        // 6. NumberOfSets is known to be above 0 here, so
                                                        // one of the two branches always runs.
                                                        if (k.NumberOfSets == 1)
                                                        {
                                                            AddCellBoth2(ws, k.NumberOfSets.ToString() + " SET" + Environment.NewLine + "OF " + k.NumberOfBars.ToString(), countrows - 1, 5, 0);
                                                        }
                                                        else if (k.NumberOfSets > 1)
                                                        {
                                                            AddCellBoth2(ws, k.NumberOfSets.ToString() + " SETS" + Environment.NewLine + "OF " + k.NumberOfBars.ToString(), countrows - 1, 5, 0);
                                                        }

                                                        // On the second row, the maximum values for B
                                                        // through F go under the same columns as the first
                                                        // row's B–F lengths (9 to 23), each with its own
                                                        // isBlank Max flag. H, J and K have no maximum
                                                        // values on this row.
                                                        string firstValueBMax = GetFeetInchesOrFractionsBasedOnType(k.BMax , k.isBlankBMax, "feet");
                                                        string secondValueBMax = GetFeetInchesOrFractionsBasedOnType(k.BMax, k.isBlankBMax, "inches");
                                                        string thirdValueBMax = GetFeetInchesOrFractionsBasedOnType(k.BMax, k.isBlankBMax, "fractions");

                                                        AddCell(ws, firstValueBMax, countrows, 9, 0);
                                                        AddCell(ws, secondValueBMax, countrows, 10, 0);
                                                        AddFractionCell(ws, thirdValueBMax, countrows, 11);

                                                        string firstValueCMax = GetFeetInchesOrFractionsBasedOnType(k.CMax, k.isBlankCMax, "feet");
                                                        string secondValueCMax = GetFeetInchesOrFractionsBasedOnType(k.CMax, k.isBlankCMax, "inches");
                                                        string thirdValueCMax = GetFeetInchesOrFractionsBasedOnType(k.CMax, k.isBlankCMax, "fractions");

                                                        AddCell(ws, firstValueCMax, countrows, 12, 0);
                                                        AddCell(ws, secondValueCMax, countrows, 13, 0);
                                                        AddFractionCell(ws, thirdValueCMax, countrows, 14);

                                                        string firstValueDMax = GetFeetInchesOrFractionsBasedOnType(k.DMax, k.isBlankDMax, "feet");
                                                        string secondValueDMax = GetFeetInchesOrFractionsBasedOnType(k.DMax, k.isBlankDMax, "inches");
                                                        string thirdValueDMax = GetFeetInchesOrFractionsBasedOnType(k.DMax, k.isBlankDMax, "fractions");

                                                        AddCell(ws, firstValueDMax, countrows, 15, 0);
                                                        AddCell(ws, secondValueDMax, countrows, 16, 0);
                                                        AddFractionCell(ws, thirdValueDMax, countrows, 17);

                                                        string firstValueEMax = GetFeetInchesOrFractionsBasedOnType(k.EMax, k.isBlankEMax, "feet");
                                                        string secondValueEMax = GetFeetInchesOrFractionsBasedOnType(k.EMax, k.isBlankEMax, "inches");
                                                        string thirdValueEMax = GetFeetInchesOrFractionsBasedOnType(k.EMax, k.isBlankEMax, "fractions");

                                                        AddCell(ws, firstValueEMax, countrows, 18, 0);
                                                        AddCell(ws, secondValueEMax, countrows, 19, 0);
                                                        AddFractionCell(ws, thirdValueEMax, countrows, 20);

                                                        string firstValueFMax = GetFeetInchesOrFractionsBasedOnType(k.FMax, k.isBlankFMax, "feet");
                                                        string secondValueFMax = GetFeetInchesOrFractionsBasedOnType(k.FMax, k.isBlankFMax, "inches");
                                                        string thirdValueFMax = GetFeetInchesOrFractionsBasedOnType(k.FMax, k.isBlankFMax, "fractions");

                                                        AddCell(ws, firstValueFMax, countrows, 21, 0);
                                                        AddCell(ws, secondValueFMax, countrows, 22, 0);
                                                        AddFractionCell(ws, thirdValueFMax, countrows, 23);


                                                        // Columns 24 to 33 of the second row are written as
                                                        // empty text through AddCell; column 34 is not
                                                        // touched.
                                                        for (int x = 24; x < 34; x++)
                                                        {
                                                            AddCell(ws, "", countrows, x, 0);
                                                        }

                                                        // Weight of a card with sets is the total length in
                                                        // decimal feet, times the number of bars, times the
                                                        // weight per foot for the bar size, times the number
                                                        // of sets. Example: 10 ft 6 in is 10.5 ft, and 4
                                                        // bars make 42 ft; if GetWeightByFootFromBarSize
                                                        // returned 0.668 this gives 28.056, and with 2 sets
                                                        // 56.112 is added to the subunit.
                                                        var numFeet = Convert.ToDouble(CalculateTotalLengthInFeet(k));
                                                        var numInches = Convert.ToDouble(CalculateTotalLengthInInches(k));

                                                        var totalLengthInFeet = numFeet + (numInches / 12);
                                                        var numberOfBars = totalLengthInFeet * k.NumberOfBars;
                                                        var totalWeight = numberOfBars * GetWeightByFootFromBarSize(k.BarSize);
                                                        var totalWeightPerSubUnit = totalWeight * k.NumberOfSets;

                                                        j.SumOfTotalWeights += totalWeightPerSubUnit;

                                                    }
                                                    else
                                                    {
                                                        // Single-row layout: the total length in feet and
                                                        // inches goes straight into columns 3 and 4 and the
                                                        // bar count into column 5. The remaining columns
                                                        // match the first row of the set layout.
                                                        countrows++;

                                                        AddCell(ws, k.BarSize.ToString(), countrows, 1, 0);
                                                        AddCell(ws, k.Designation.ToString(), countrows, 2, 0);
                                                        AddCell(ws, CalculateTotalLengthInFeet(k), countrows, 3, 0);
                                                        AddCell(ws, CalculateTotalLengthInInches(k), countrows, 4, 0);
                                                        AddCell(ws, k.NumberOfBars.ToString(), countrows, 5, 0);
                                                        AddCell(ws, k.BarType.ToString(), countrows, 6, 0);
                                                        AddCell(ws, DropIfZero(k.AStyle.ToString()), countrows, 7, 0);
                                                        AddCell(ws, DropIfZero(k.GStyle.ToString()), countrows, 8, 0);

                                                        string firstValueOfB = GetFeetInchesOrFractionsBasedOnType(k.BLength, k.isBlankB, "feet");
                                                        string secondValueOfB = GetFeetInchesOrFractionsBasedOnType(k.BLength, k.isBlankB, "inches");
                                                        string thirdValueOfB = GetFeetInchesOrFractionsBasedOnType(k.BLength, k.isBlankB, "fractions");

                                                        AddCell(ws, firstValueOfB, countrows, 9, 0);
                                                        AddCell(ws, secondValueOfB, countrows, 10, 0);
                                                        AddFractionCell(ws, thirdValueOfB, countrows, 11);

                                                        string firstValueOfC = GetFeetInchesOrFractionsBasedOnType(k.CLength, k.isBlankC, "feet");
                                                        string secondValueOfC = GetFeetInchesOrFractionsBasedOnType(k.CLength, k.isBlankC, "inches");
                                                        string thirdValueOfC = GetFeetInchesOrFractionsBasedOnType(k.CLength, k.isBlankC, "fractions");

                                                        AddCell(ws, firstValueOfC, countrows, 12, 0);
                                                        AddCell(ws, secondValueOfC, countrows, 13, 0);
                                                        AddFractionCell(ws, thirdValueOfC, countrows, 14);

                                                        string firstValueOfD = GetFeetInchesOrFractionsBasedOnType(k.DLength, k.isBlankD, "feet");
                                                        string secondValueOfD = GetFeetInchesOrFractionsBasedOnType(k.DLength, k.isBlankD, "inches");
                                                        string thirdValueOfD = GetFeetInchesOrFractionsBasedOnType(k.DLength, k.isBlankD, "fractions");

                                                        AddCell(ws, firstValueOfD, countrows, 15, 0);
                                                        AddCell(ws, secondValueOfD, countrows, 16, 0);
                                                        AddFractionCell(ws, thirdValueOfD, countrows, 17);

                                                        string firstValueOfE = GetFeetInchesOrFractionsBasedOnType(k.ELength, k.isBlankE, "feet");
                                                        string secondValueOfE = GetFeetInchesOrFractionsBasedOnType(k.ELength, k.isBlankE, "inches");
                                                        string thirdValueOfE = GetFeetInchesOrFractionsBasedOnType(k.ELength, k.isBlankE, "fractions");

                                                        AddCell(ws, firstValueOfE, countrows, 18, 0);
                                                        AddCell(ws, secondValueOfE, countrows, 19, 0);
                                                        AddFractionCell(ws, thirdValueOfE, countrows, 20);

                                                        string firstValueOfF = GetFeetInchesOrFractionsBasedOnType(k.FLength, k.isBlankF, "feet");
                                                        string secondValueOfF = GetFeetInchesOrFractionsBasedOnType(k.FLength, k.isBlankF, "inches");
                                                        string thirdValueOfF = GetFeetInchesOrFractionsBasedOnType(k.FLength, k.isBlankF, "fractions");

                                                        AddCell(ws, firstValueOfF, countrows, 21, 0);
                                                        AddCell(ws, secondValueOfF, countrows, 22, 0);
                                                        AddFractionCell(ws, thirdValueOfF, countrows, 23);

                                                        string firstValueOfH = GetFeetInchesOrFractionsBasedOnType(k.HLength, k.isBlankH, "feet");
                                                        string secondValueOfH = GetFeetInchesOrFractionsBasedOnType(k.HLength, k.isBlankH, "inches");
                                                        string thirdValueOfH = GetFeetInchesOrFractionsBasedOnType(k.HLength, k.isBlankH, "fractions");

                                                        AddCell(ws, firstValueOfH, countrows, 24, 0);
                                                        AddCell(ws, secondValueOfH, countrows, 25, 0);
                                                        AddFractionCell(ws, thirdValueOfH, countrows, 26);

                                                        string firstValueOfJ = GetFeetInchesOrFractionsBasedOnType(k.JLength, k.isBlankJ, "feet");
                                                        string secondValueOfJ = GetFeetInchesOrFractionsBasedOnType(k.JLength, k.isBlankJ, "inches");
                                                        string thirdValueOfJ = GetFeetInchesOrFractionsBasedOnType(k.JLength, k.isBlankJ, "fractions");

                                                        AddCell(ws, firstValueOfJ, countrows, 27, 0);
                                                        AddCell(ws, secondValueOfJ, countrows, 28, 0);
                                                        AddFractionCell(ws, thirdValueOfJ, countrows, 29);

                                                        string firstValueOfK = GetFeetInchesOrFractionsBasedOnType(k.KLength, k.isBlankK, "feet");
                                                        string secondValueOfK = GetFeetInchesOrFractionsBasedOnType(k.KLength, k.isBlankK, "inches");
                                                        string thirdValueOfK = GetFeetInchesOrFractionsBasedOnType(k.KLength, k.isBlankK, "fractions");

                                                        AddCell(ws, firstValueOfK, countrows, 30, 0);
                                                        AddCell(ws, secondValueOfK, countrows, 31, 0);
                                                        AddFractionCell(ws, thirdValueOfK, countrows, 32);

                                                        string firstValueOfN = DropIfZero(k.NLength.ToString());
                                                        string secondValueOfO = DropIfZero(k.OLength.ToString());

                                                        AddCell(ws, firstValueOfN, countrows, 33, 0);
                                                        AddCell(ws, secondValueOfO, countrows, 34, 0);

                                                        // Uses the same weight formula as the set layout but
                                                        // without a set multiplier. Example: 8 ft 3 in is
                                                        // 8.25 ft, and 5 bars make 41.25 ft, which is then
                                                        // multiplied by the bar size's weight per foot.
                                                        var numFeet = Convert.ToDouble(CalculateTotalLengthInFeet(k));
                                                        var numInches = Convert.ToDouble(CalculateTotalLengthInInches(k));

                                                        var totalLengthInFeet = numFeet + (numInches / 12);
                                                        var numberOfBars = totalLengthInFeet * k.NumberOfBars;
                                                        var totalWeight = numberOfBars * GetWeightByFootFromBarSize(k.BarSize);

                                                        j.SumOfTotalWeights += totalWeight;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                // Runs once for each unit that was written and each time redraws a
                                // thick outline from row 1 to the current cursor across all 34
                                // columns, so the last run frames every unit block on the sheet.
                                ws.Range(1, 1, countrows, 34).Style.Border.OutsideBorder = XLBorderStyleValues.Thick;
                            }
                        }
                    }

                    // The summary lists every unit and every subunit, including those skipped on
                    // RebarData, using the SumOfTotalWeights values as they stand after the loop
                    // above.
                    var summaryWS = wb.Worksheets.Add("WeightSummary");
                    int countSummaryRows = 1;
                    foreach (Unit i in allUnits)
                    {
                        // Running total for this unit, summed from unrounded products so that
                        // rounding happens only once, at the end.
                        double RequiredUnitsXWeight = 0;

                        // Each unit block has a bold heading row, a units row with LBS under
                        // columns 2 and 4, one row per subunit, and a Total Weight row. One empty
                        // row follows, because countSummaryRows advances by 2.
                        summaryWS.Cell(countSummaryRows, 1).Value = i.Name;
                        summaryWS.Cell(countSummaryRows, 1).Style.Font.Bold = true;
                        summaryWS.Cell(countSummaryRows, 1).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        summaryWS.Cell(countSummaryRows, 2).Value = "Per Subunit";
                        summaryWS.Cell(countSummaryRows, 2).Style.Font.Bold = true;
                        summaryWS.Cell(countSummaryRows, 2).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        summaryWS.Cell(countSummaryRows, 3).Value = "No of Subunits";
                        summaryWS.Cell(countSummaryRows, 3).Style.Font.Bold = true;
                        summaryWS.Cell(countSummaryRows, 3).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        summaryWS.Cell(countSummaryRows, 4).Value = "Total";
                        summaryWS.Cell(countSummaryRows, 4).Style.Font.Bold = true;
                        summaryWS.Cell(countSummaryRows, 4).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);


                        countSummaryRows++;

                        summaryWS.Cell(countSummaryRows, 1).Value = "";
                        summaryWS.Cell(countSummaryRows, 2).Value = "LBS";
                        summaryWS.Cell(countSummaryRows, 2).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        summaryWS.Cell(countSummaryRows, 3).Value = "";
                        summaryWS.Cell(countSummaryRows, 4).Value = "LBS";
                        summaryWS.Cell(countSummaryRows, 4).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);

                        countSummaryRows++;

                        foreach (SubUnit j in i.SubUnits)
                        {
                            summaryWS.Cell(countSummaryRows, 1).Value = j.Name;
                            // Column 2 is the subunit weight rounded to whole pounds; column 4 is
                            // that weight times NumRequired, rounded separately. Example: 1234.6
                            // with NumRequired 3 shows 1235 and 3704, which is 3703.8 rounded.
                            // Math.Round rounds midpoints to even, so 2.5 becomes 2.
                            summaryWS.Cell(countSummaryRows, 2).Value = Math.Round(j.SumOfTotalWeights, 0);
                            summaryWS.Cell(countSummaryRows, 3).Value = j.NumRequired;
                            summaryWS.Cell(countSummaryRows, 4).Value = Math.Round(j.NumRequired * j.SumOfTotalWeights, 0);

                            RequiredUnitsXWeight += (j.NumRequired * j.SumOfTotalWeights);

                            countSummaryRows++;
                        }

                        summaryWS.Cell(countSummaryRows, 1).Value = "Total Weight:";
                        summaryWS.Cell(countSummaryRows, 1).Style.Font.Bold = true;
                        // The unit total is rounded from the unrounded sum, so it can differ
                        // slightly from adding up the rounded values in column 4.
                        summaryWS.Cell(countSummaryRows, 4).Value = Math.Round(RequiredUnitsXWeight, 0);
                        summaryWS.Cell(countSummaryRows, 4).Style.Font.Bold = true;

                        countSummaryRows += 2;

                    }

                    
                    // Fits the four summary columns to their text once all rows exist; RebarData
                    // keeps the fixed column width set earlier.
                    for (int x = 1; x < 5; x++) 
                    { 
                        summaryWS.Column(x).AdjustToContents();
                    }

                    // If SaveAs throws, for example because the file is open in another program,
                    // the message is shown and the method returns, so Process.Start is never
                    // reached.
                    try
                    {
                        wb.SaveAs(report.FileName);
                        // On success, the path without .xlsx is kept so the XML save and load
                        // dialogs offer the same name. Example: C:\Jobs\Bridge.xlsx becomes
                        // C:\Jobs\Bridge.
                        saveFileName = report.FileName.Replace(".xlsx", "");
                    }
                    catch(Exception ex)
                    {
                        MessageBox.Show(ex.Message);
                        return;
                    }

                }

                // The file is opened after the workbook is disposed, and only when SaveAs
                // succeeded.
                Process.Start(report.FileName);
            }
        }

        /// <summary>
        /// Menu entry for the Excel report; it passes the label Current as GenerateReport's version
        /// argument.
        /// </summary>
        private void reportToolStripMenuItem_Click(object sender, EventArgs e)
        {
            GenerateReport("Current");
        }

        /// <summary>
        /// Writes all units to an XML file chosen by the user, but only when at least one subunit
        /// holds a card; otherwise a message is shown and nothing is written.
        /// </summary>
        private void saveToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // When the selected tree node has a parent, that node is passed to SaveCardsForSubUnit
            // before the card check and serialization run. Top-level nodes, and the case where no
            // node is selected, skip this step.
            if(selectedTreeNode != null) 
            { 
                if(selectedTreeNode.Parent != null)
                {
                    SaveCardsForSubUnit(selectedTreeNode);
                }
            }

            // Set when any subunit in any unit has at least one card. The loop keeps scanning
            // after the first hit, which does not change the result.
            bool containsOneCard = false;
            foreach (Unit unit in allUnits)
            {
                if (unit.SubUnits.Count > 0)
                {
                    foreach (SubUnit subUnit in unit.SubUnits)
                    {
                        if (subUnit.Cards.Count > 0)
                        {
                            containsOneCard = true;
                        }
                    }
                }
            }

            if (containsOneCard)
            {
                SaveFileDialog save = new SaveFileDialog();
                save.Filter = "XML | *.xml";
                if(saveFileName != "")
                {
                    save.FileName = saveFileName;
                }
                if (save.ShowDialog() == DialogResult.OK)
                {
                    // XmlSerializer writes the whole List<Unit> graph, and StreamWriter creates
                    // the file or overwrites an existing one.
                    XmlSerializer writer = new XmlSerializer(typeof(List<Unit>));

                    using (TextWriter f = new StreamWriter(save.FileName))
                    {
                        writer.Serialize(f, allUnits);
                        Text = FormText +  " - " + save.FileName;
                    }
                    // After a successful write, changes is cleared so that load and clear stop
                    // prompting. The path without .xml is remembered for later dialogs, for
                    // example C:\Jobs\Bridge.xml becomes C:\Jobs\Bridge.
                    changes = false;
                    saveFileName = save.FileName.Replace(".xml", "");
                    saveToolStripMenuItem1.Enabled = true;
                }
            }
            else
            {
                MessageBox.Show("There are no completed Cards.");
            }
        }

        /// <summary>
        /// Replaces allUnits with the contents of an XML file. With unsaved changes, SavedForm asks
        /// first: Yes offers a save dialog, Cancel stops the load, and any other answer continues
        /// without saving. Choosing Yes and then cancelling the save dialog still continues to the
        /// open dialog.
        /// </summary>
        private void loadToolStripMenuItem_Click(object sender, EventArgs e)
        {
            bool stopLoad = false;

            if (changes)
            {
                SavedForm save = new SavedForm("loading");
                save.ShowDialog();

                if (save.DialogResult == DialogResult.Yes)
                {
                    SaveFileDialog updateSave = new SaveFileDialog();
                    if(saveFileName != "")
                    {
                        updateSave.FileName = saveFileName;
                    }
                    updateSave.Filter = "XML | *.xml";
                    if (updateSave.ShowDialog() == DialogResult.OK)
                    {
                        XmlSerializer writer = new XmlSerializer(typeof(List<Unit>));
                        using (TextWriter f = new StreamWriter(updateSave.FileName))
                        {
                            writer.Serialize(f, allUnits);
                        }

                        // Records the saved path and shows it in the title; both are replaced
                        // again if a file is then loaded.
                        saveFileName = updateSave.FileName.Replace(".xml", "");
                        saveToolStripMenuItem1.Enabled = true;
                        Text = FormText + " " + updateSave.FileName;
                    }
                }
                else if (save.DialogResult == DialogResult.Cancel)
                {
                    stopLoad = true;
                }
            }

            // Reached when there were no unsaved changes, or when the user answered anything other
            // than Cancel.
            if (!stopLoad)
            {
                OpenFileDialog load = new OpenFileDialog();

                if (saveFileName != "")
                {
                    load.FileName = saveFileName;
                }
                load.Filter = "XML | *.xml";
                if (load.ShowDialog() == DialogResult.OK)
                {
                    // Deserializing creates a new list, and allUnits is pointed at it, so the
                    // previously held units are no longer referenced from this field.
                    XmlSerializer reader = new XmlSerializer(typeof(List<Unit>));

                    using (StreamReader f = new StreamReader(load.FileName))
                    {
                        allUnits = (List<Unit>)reader.Deserialize(f);
                        f.Close();
                        Text = FormText + " - " + load.FileName;
                    }

                    // Reads every int or nullable int property of each loaded card through
                    // Convert.ToInt32; any exception is shown in a message box and the loop
                    // continues.
                    foreach (Unit u in allUnits)
                    {
                        foreach (SubUnit subUnit in u.SubUnits)
                        {
                            foreach (Card card in subUnit.Cards)
                            {
                                foreach (PropertyInfo prop in card.GetType().GetProperties())
                                {

                                    // Nullable.GetUnderlyingType returns null for non-nullable
                                    // types, so ?? falls back to the declared type; this way int?
                                    // and int are both treated as int.
                                    var type = Nullable.GetUnderlyingType(prop.PropertyType) ?? prop.PropertyType;
                                    if (type == typeof(int))
                                    {
                                        try
                                        {
                                            var propVal = Convert.ToInt32(prop.GetValue(card));
                                        }
                                        catch(Exception ex)
                                        {
                                            MessageBox.Show(ex.Message);
                                        }


                                    }
                                }
                            }
                        }
                    }

                    // VerifyIsBlankStatus runs on the freshly loaded data. Any exception it throws
                    // is shown with the caption Error, and loading still completes.
                    try
                    {
                        VerifyIsBlankStatus();
                    }
                    catch(Exception ex) 
                    {
                        MessageBox.Show(ex.Message, "Error");
                    }

                    // Rebuilds the tree from the new allUnits and clears the pictures. It then
                    // records the base path and clears changes, because the data in memory now
                    // matches the file.
                    RefreshUnitTreeView();
                    ClearPictureBoxes();
                    saveFileName = load.FileName.Replace(".xml", "");
                    saveToolStripMenuItem1.Enabled = true;
                    changes = false;
                }
            }
        }

        private void renameSubUnitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            OpenRenameForm(selectedTreeNode);
        }

        private void addUnitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            OpenCreateUnitForm();
        }

        /// <summary>
        /// Moves a dragged subunit node onto a unit node by moving the SubUnit object between the
        /// two units' SubUnits lists, then rebuilds the tree from allUnits. Nodes are matched to
        /// model objects by text: the parent's text against unit names, the dragged node's text
        /// after RemoveNumRequired against subunit names, and the target's text against unit names.
        /// </summary>
        private void TVunits_DragDrop(object sender, DragEventArgs e)
        {
            // Drag event coordinates are in screen space; PointToClient converts them so GetNodeAt
            // can find the node under the cursor, which is null over empty space.
            Point targetPoint = TVunits.PointToClient(new Point(e.X, e.Y));
            TreeNode target = TVunits.GetNodeAt(targetPoint);

            TreeNode newNode = (TreeNode)e.Data.GetData(typeof(TreeNode));

            // Only child nodes can be moved, and only onto an existing node other than themselves;
            // every other drop just redraws the tree.
            if ((newNode.Parent != null) && (target != null) && (target != newNode))
            {
                Unit newUnit = null;
                Unit oldUnit = null;
                SubUnit targetSubUnit = null;

                // Because of the else if, a unit that matches the dragged node's parent is never
                // taken as the target. Dropping onto the subunit's own unit therefore leaves
                // newUnit null and nothing moves. If several subunits match the name, the last one
                // found is moved.
                foreach (Unit unit in allUnits)
                {
                    if (unit.Name == newNode.Parent.Text)
                    {
                        oldUnit = unit;
                        foreach (SubUnit subunit in unit.SubUnits)
                        {
                            if (subunit.Name == RemoveNumRequired((newNode.Text)))
                            {
                                targetSubUnit = subunit;
                            }
                        }
                    }
                    else if (unit.Name == target.Text)
                    {
                        newUnit = unit;
                    }
                }

                // All three lookups must succeed. A drop onto a node whose text matches no unit
                // name leaves newUnit null, and the lists are left untouched.
                if (newUnit != null && oldUnit != null && targetSubUnit != null)
                {
                    // The same object is added before it is removed, so its cards move with it.
                    // Units are matched again by name, so every unit with that name receives the
                    // subunit and every unit named like the old one loses it.
                    foreach (Unit unit in allUnits)
                    {
                        if (unit.Name == newUnit.Name)
                        {
                            unit.SubUnits.Add(targetSubUnit);
                        }
                    }

                    foreach (Unit unit in allUnits)
                    {
                        if (unit.Name == oldUnit.Name)
                        {
                            unit.SubUnits.Remove(targetSubUnit);
                        }
                    }
                }


                // Rebuilding from allUnits makes the tree match the model whether or not a move
                // happened.
                RefreshUnitTreeView();
            }
            else
            {
                RefreshUnitTreeView();
            }
        }

        private void TVunits_DragEnter(object sender, DragEventArgs e)
        {
            // Any drag that enters the tree is shown with the Move effect.
            e.Effect = DragDropEffects.Move;
        }

        private void TVunits_DragOver(object sender, DragEventArgs e)
        {
            Point targetPoint = TVunits.PointToClient(new Point(e.X, e.Y));

            // Selects whichever node is under the cursor during a drag to highlight the drop
            // target; over empty space the selection becomes null.
            TVunits.SelectedNode = TVunits.GetNodeAt(targetPoint);

        }

        private void TVunits_ItemDrag(object sender, ItemDragEventArgs e)
        {
            // Left-button drags allow Move and right-button drags allow Copy; other buttons start
            // no drag.
            if (e.Button == MouseButtons.Left)
            {
                DoDragDrop(e.Item, DragDropEffects.Move);
            }
            else if (e.Button == MouseButtons.Right)
            {
                DoDragDrop(e.Item, DragDropEffects.Copy);
            }

        }

        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Resets to a single default unit and subunit, first offering to save when there are
        /// unsaved changes. Yes opens a save dialog, Cancel stops the clear, and any other answer
        /// clears without saving. Cancelling the save dialog after Yes still clears.
        /// </summary>
        private void clearToolStripMenuItem_Click(object sender, EventArgs e)
        {
            bool stopClear = false;

            if (changes)
            {
                SavedForm save = new SavedForm("clearing");
                save.ShowDialog();

                if (save.DialogResult == DialogResult.Yes)
                {
                    // This dialog is not prefilled and the chosen path is not recorded;
                    // saveFileName is set to empty further down either way.
                    SaveFileDialog updateSave = new SaveFileDialog();
                    updateSave.Filter = "XML | *.xml";
                    if (updateSave.ShowDialog() == DialogResult.OK)
                    {
                        XmlSerializer writer = new XmlSerializer(typeof(List<Unit>));
                        using (TextWriter f = new StreamWriter(updateSave.FileName))
                        {
                            writer.Serialize(f, allUnits);
                        }

                        Text = FormText + " - " + updateSave.FileName;
                    }
                }
                else if (save.DialogResult == DialogResult.Cancel)
                {
                    stopClear = true;
                }
            }

            if (!stopClear) 
            { 
                // Removes rows from the second-to-last index down to 0 and keeps the last row,
                // which is the uncommitted new row when the grid allows adding rows and cannot be
                // removed. Going backwards keeps the remaining indices valid as rows disappear.
                // With one row or none, nothing is removed.
                if(DGVCards.Rows.Count > 1)
                {
                    for(int i = DGVCards.Rows.Count - 2; i >= 0; i--)
                    {
                        DGVCards.Rows.Remove(DGVCards.Rows[i]);
                    }
                }
                // The model is emptied and rebuilt with one unit and one subunit under it, with 1
                // as the third argument; the tree is then refreshed from that model.
                allUnits.Clear();
                CreateUnit("Your Unit - Right Click to Edit");
                CreateSubUnit("Your Unit - Right Click to Edit", "Your Subunit/Location - Right Click to Edit", 1);
                RefreshUnitTreeView();
                // The card grid is hidden and the pictures are cleared. changes and saveFileName
                // are reset, so the next dialogs open without a name and no save prompt appears.
                DGVCards.Hide();
                ClearPictureBoxes();
                changes = false;
                saveFileName = "";
                // Resets the active form's title to FormText, which drops any file path shown
                // there.
                Form.ActiveForm.Text = FormText;
            }
        }

        /// <summary>
        /// Only records the current selection: copyRows is set and rw holds the grid's SelectedRows
        /// collection. No rows are duplicated in this handler.
        /// </summary>
        private void copySelectedRowsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            copyRows = true;
            rw = DGVCards.SelectedRows;
        }
    }
}

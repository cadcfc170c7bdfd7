/*
 * Writes boring-log workbooks with ClosedXML into temp files and checks what BoreHoles reads from
 * them and which errors its validation reports. MakeWorkbook creates a workbook, lets each test
 * add sheets through its callback and saves it. FillSheet puts one complete log on a sheet, which
 * tests then change cell by cell to set up the case under test. GetBoreHoleData returns one entry
 * per sheet read, and IsValidSpreadSheet appends its messages to the list it is given.
 */
using System;
using System.Collections.Generic;
using System.IO;
using ClosedXML.Excel;
using PELTELIN.CADD.GeotechnicalData;
using Xunit;

namespace GeotechnicalData.Tests
{
    public class BoreHolesTests
    {
        // A boring-log workbook in the fixed cell layout the reader expects: plot flag in B1,
        // header in D3..D20 (custom labels C/D from row 21), blow counts F/G, strata I/J/K and lab
        // rows M..W (custom lab labels AJ..AM), all from row 4.
        static void FillSheet(IXLWorksheet ws, string plot, string boring)
        {
            // In the first test "Yes" reads back as true and "no" as false.
            ws.Cell(1, 2).Value = plot;
            ws.Cell(3, "D").Value = boring;
            ws.Cell(4, "D").Value = "12+00";
            ws.Cell(5, "D").Value = "CL SR 9";
            ws.Cell(6, "D").Value = "25 RT";
            // Elevation as a number; one test clears it (read back as 0) and another replaces it
            // with text (reported as an error).
            ws.Cell(11, "D").Value = 42.5;
            ws.Cell(12, "D").Value = "2020-01-05";
            ws.Cell(16, "D").Value = 8;
            ws.Cell(17, "D").Value = 4.5;
            ws.Cell(20, "D").Value = "2 bags";
            ws.Cell(21, "C").Value = "Inspector";
            ws.Cell(21, "D").Value = "J. Smith";
            // Two blow-count rows; the second count is text rather than a number and comes back
            // unchanged as WOR.
            ws.Cell(4, "F").Value = 1.5; ws.Cell(4, "G").Value = "12";
            ws.Cell(5, "F").Value = 3.0; ws.Cell(5, "G").Value = "WOR";
            ws.Cell(4, "I").Value = 5; ws.Cell(4, "J").Value = "SAND"; ws.Cell(4, "K").Value = "Fine sand";
            ws.Cell(5, "I").Value = 12; ws.Cell(5, "J").Value = "CLAY"; ws.Cell(5, "K").Value = "Soft clay";
            // One lab-testing row; the 3.5 in O4 reads back as its EndDepth.
            ws.Cell(4, "M").Value = "SPT"; ws.Cell(4, "N").Value = 2; ws.Cell(4, "O").Value = 3.5;
            ws.Cell(4, "P").Value = "S-1"; ws.Cell(4, "Q").Value = "25";
            // AJ holds the custom lab label and AK its value, which reads back as "wet".
            ws.Cell(4, "AJ").Value = "Note"; ws.Cell(4, "AK").Value = "wet";
        }

        static string MakeWorkbook(Action<XLWorkbook> fill)
        {
            // A unique name per call keeps the workbooks of different tests apart.
            string path = Path.Combine(Path.GetTempPath(), "borelog_" + Guid.NewGuid().ToString("N") + ".xlsx");
            using (var wb = new XLWorkbook())
            {
                fill(wb);
                wb.SaveAs(path);
            }
            return path;
        }

        [Fact]
        public void GetBoreHoleData_ReadsEachPlottedSheetInTheFixedLayout()
        {
            string file = MakeWorkbook(wb =>
            {
                // The Notes sheet has only B1 set and adds no entry, so two entries come back, in
                // sheet order.
                FillSheet(wb.AddWorksheet("B-1"), "Yes", "B-1");
                FillSheet(wb.AddWorksheet("B-2"), "no", "B-2");
                wb.AddWorksheet("Notes").Cell(1, 2).Value = "legend";
            });

            BoreHoles holes = BoreHoles.GetBoreHoleData(file);

            Assert.Equal(2, holes.boreHoleDataList.Count);
            BoreHoleData first = holes.boreHoleDataList[0];
            Assert.True(first.PlotBoring);
            Assert.False(holes.boreHoleDataList[1].PlotBoring);
            Assert.Equal("B-1", first.headerFooterData.BoringNumber);
            Assert.Equal(42.5, first.headerFooterData.Elevation);
            Assert.Equal(8, first.headerFooterData.CasingLength);
            Assert.Equal(4.5, first.headerFooterData.GroundWaterDepth);
            // Header rows left blank give NaN for SeasonHiWaterDepth, unlike the cleared elevation
            // in the next test, which reads as 0.
            Assert.True(double.IsNaN(first.headerFooterData.SeasonHiWaterDepth));
            Assert.Equal("Inspector", first.headerFooterData.CustomLabelList[0].Label);
            Assert.Equal(2, first.blowCountDataList.Count);
            Assert.Equal("WOR", first.blowCountDataList[1].BlowCount);
            Assert.Equal(2, first.stratumDataList.Count);
            Assert.Equal("CLAY", first.stratumDataList[1].SoilPattern);
            Assert.Single(first.labTestingDataList);
            Assert.Equal(3.5, first.labTestingDataList[0].EndDepth);
            Assert.Equal("wet", first.labTestingDataList[0].CustomLabelList[0].Value);
        }

        [Fact]
        public void GetBoreHoleData_ReadsASheetWithABlankElevation()
        {
            string file = MakeWorkbook(wb =>
            {
                var ws = wb.AddWorksheet("B-1");
                FillSheet(ws, "yes", "B-1");
                // Clearing D11 leaves the elevation blank; it is read as 0 rather than NaN.
                ws.Cell(11, "D").Clear();
            });

            BoreHoles holes = BoreHoles.GetBoreHoleData(file);

            // Assert.Single also checks that exactly one sheet was read.
            Assert.Equal(0, Assert.Single(holes.boreHoleDataList).headerFooterData.Elevation);
        }

        [Fact]
        public void IsValidSpreadSheet_PassesAWellFormedLog()
        {
            string file = MakeWorkbook(wb => FillSheet(wb.AddWorksheet("B-1"), "yes", "B-1"));
            var errors = new List<string>();
            BoreHoles.IsValidSpreadSheet(file, errors);
            Assert.Empty(errors);
        }

        [Fact]
        public void IsValidSpreadSheet_ReportsBadHeaderCellsAndHalfFilledBlowCountRows()
        {
            string file = MakeWorkbook(wb =>
            {
                var ws = wb.AddWorksheet("B-9");
                FillSheet(ws, "yes", "B-9");
                ws.Cell(11, "D").Value = "high";   // elevation not a number
                ws.Cell(17, "D").Value = -2;       // negative water depth
                ws.Cell(6, "F").Clear();
                ws.Cell(6, "G").Value = "14";   // count without a depth
            });
            var errors = new List<string>();
            BoreHoles.IsValidSpreadSheet(file, errors);

            // Each bad header cell gives one message of the form "Error on tab: <sheet> Row: <n>
            // of Header/Footer", so rows 11 and 17 each appear.
            Assert.Contains("Error on tab: B-9 Row: 11 of Header/Footer", errors);
            Assert.Contains("Error on tab: B-9 Row: 17 of Header/Footer", errors);
            // the depth-less row is reported by the pair check and again by the depth check
            Assert.Equal(2, errors.FindAll(e => e.Contains("Row:  6 ") || e.Contains("Row: 6 ")).Count);
        }
    }
}

/*
 * Calls the light pole and load center report writers directly and reads the workbooks back with
 * ClosedXML. A ModalDriver answers the save dialog with a chosen path, or null to cancel, and
 * answers the "open the report?" box with No. The tests pin the layout: a title in row 1, headers
 * in row 2, data from row 3, and 58 records per sheet before the next sheet starts. The cancel and
 * failed-save paths are expected to write nothing and to report through a message rather than an
 * exception.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using C3DLightPoleData;
using ClosedXML.Excel;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace C3DLightPoleData.Tests
{
    /// <summary>The two reports, as FormPoleData calls them; ModalDriver answers the save dialog and the "open it?" box (No).</summary>
    public class ReportTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "poles-" + Guid.NewGuid().ToString("N"));

        public ReportTests() { Directory.CreateDirectory(dir); }

        /// <summary>
        /// Errors are swallowed so that teardown cannot fail a test that already passed or failed
        /// on its own.
        /// </summary>
        public void Dispose() { try { Directory.Delete(dir, true); } catch { } }

        /// <summary>
        /// The poles are P1 to Pn, with the easting 612345.678 + i, so P1 is expected at 612346.678
        /// in B3.
        /// </summary>
        private static List<LightPoleDataObject> Poles(int n) => Enumerable.Range(1, n).Select(i => new LightPoleDataObject
        {
            poleNumber = "P" + i, easting = 612345.678 + i, northing = 5.3, alignment = "CL", station = "10+00.00",
            offset = "12.5", payItemNumber = "715-1-11", circuitNumber = "C" + i, maintainingAgency = "FDOT"
        }).ToList();

        [Fact]
        public void LightPoleReportWritesTitleHeaderAndRowsWithFiftyEightPolesASheet()
        {
            string file = Path.Combine(dir, "LightPoleDataTable.xlsx");
            // Answering No keeps the finished report from being opened.
            using (var driver = new ModalDriver().OnFileDialog(d => file).OnMessageBox(t => DialogResult.No))
            {
                // dir is passed in, but the file goes wherever the save dialog answer points.
                LightPoleDataObject.WriteLightPoleDataReport(Poles(120), dir);
                Assert.Equal(new[] { "Report Created, would you like to open the report?" }, driver.Messages);
            }
            using (var wb = new XLWorkbook(file))
            {
                // 120 poles at 58 a sheet split 58 + 58 + 4, which gives three sheets.
                Assert.Equal(new[] { "Sheet1", "Sheet2", "Sheet3" }, wb.Worksheets.Select(w => w.Name));
                var s1 = wb.Worksheet("Sheet1");
                Assert.Equal("Lighting Data Table", s1.Cell("A1").GetString());
                Assert.Equal("Pay Item", s1.Cell("W2").GetString());
                Assert.Equal("P1", s1.Cell("A3").GetString());
                Assert.Equal(612346.678, s1.Cell("B3").GetDouble(), 6);
                // The easting cell carries the "00.00" number format.
                Assert.Equal("00.00", s1.Cell("B3").Style.NumberFormat.Format);
                Assert.Equal("C1", s1.Cell("U3").GetString());
                // Row 60 is row 3 plus 57, so the 58th pole is the last row on Sheet1.
                Assert.Equal("P58", s1.Cell("A60").GetString());
                Assert.Equal("P59", wb.Worksheet("Sheet2").Cell("A3").GetString());
                // Sheet3 starts with P117 in A3, so P120 lands in A6 and A7 stays empty.
                Assert.Equal("P120", wb.Worksheet("Sheet3").Cell("A6").GetString());
                Assert.True(wb.Worksheet("Sheet3").Cell("A7").IsEmpty());
            }
        }

        [Fact]
        public void LoadCenterReportPutsTheFiftyNinthOnSheetTwo()
        {
            string file = Path.Combine(dir, "LoadCenterDataTable.xlsx");
            // 59 centers are one more than a sheet holds, so exactly one should spill onto Sheet2.
            var centers = Enumerable.Range(1, 59).Select(i => new LoadCenterDataObject
            { loadCenterNumber = "LC" + i, easting = 100.5, northing = 200.25, alignment = "CL", station = "1+00.00", offset = "3", payItemNumber = "639-1-122" }).ToList();
            using (new ModalDriver().OnFileDialog(d => file).OnMessageBox(t => DialogResult.No))
                LoadCenterDataObject.WriteLoadCenterDataReport(centers, dir);
            using (var wb = new XLWorkbook(file))
            {
                var s1 = wb.Worksheet("Sheet1");
                Assert.Equal("Load Center Data Table", s1.Cell("A1").GetString());
                Assert.Equal("LC1", s1.Cell("A3").GetString());
                Assert.Equal(200.25, s1.Cell("C3").GetDouble(), 6);
                Assert.Equal("639-1-122", s1.Cell("G3").GetString());
                // LC59 heads Sheet2, so load centers also hold 58 to a sheet.
                Assert.Equal("LC59", wb.Worksheet("Sheet2").Cell("A3").GetString());
            }
        }

        [Fact]
        public void CancellingTheSaveDialogWritesNothing()
        {
            // A null answer stands for cancelling the save dialog.
            using (var driver = new ModalDriver().OnFileDialog(d => null))
            {
                LightPoleDataObject.WriteLightPoleDataReport(Poles(2), dir);
                // An empty list with a cancelled dialog must also end quietly, with no message
                // shown.
                LoadCenterDataObject.WriteLoadCenterDataReport(new List<LoadCenterDataObject>(), dir);
                Assert.Empty(driver.Messages);
            }
            // Neither writer left a file behind.
            Assert.Empty(Directory.GetFiles(dir));
        }

        [Fact]
        public void AFailedSaveIsReportedNotThrown()
        {
            // The folder named in the answer is a plain file, so the workbook can't be saved there.
            File.WriteAllText(Path.Combine(dir, "notafolder"), "");
            // The path runs through a plain file, so saving under it must fail.
            string file = Path.Combine(dir, "notafolder", "LightPoleDataTable.xlsx");
            using (var driver = new ModalDriver().OnFileDialog(d => file))
            {
                LightPoleDataObject.WriteLightPoleDataReport(Poles(1), dir);
                // Exactly one message, which carries the failure text, and no exception escapes
                // the writer.
                Assert.StartsWith("Report could not be created:", Assert.Single(driver.Messages));
            }
        }
    }
}

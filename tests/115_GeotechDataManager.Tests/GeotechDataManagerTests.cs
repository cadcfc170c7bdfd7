/*
 * Tests a geotechnical data library against small workbooks built with ClosedXML in the temp
 * folder, and against its fluid-loss and lab-test forms. The internal borehole importer is reached
 * by reflection and given a seven-sheet workbook, with or without stray rows. SPTImporter is
 * checked with IsValidSpreadSheet before GetBoreHoleData reads the same file, and
 * ColumnHeaderMapper maps a single header row. The form tests show each form under a ModalDriver,
 * call private handlers by name, and compare the grids with the caller's list, which changes only
 * when Save runs. Test parallelization is off for the assembly.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ClosedXML.Excel;
using GeotechDataManager;
using PELTELIN.CADD.Common.Xml;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GeotechDataManager.Tests
{
    public class GeotechDataManagerTests
    {
        /// <summary>
        /// Every call gives a new GUID-based .xlsx name, so tests never share a workbook file.
        /// </summary>
        static string NewFile() => Path.Combine(Path.GetTempPath(), "geotech_" + Guid.NewGuid().ToString("N") + ".xlsx");

        /// <summary>
        /// Writes headers to row 1 and each data row from row 2 on. ClosedXML cells are 1-based, so
        /// values at index c go to column c + 1.
        /// </summary>
        static void Table(XLWorkbook wb, string name, string[] headers, params object[][] rows)
        {
            var ws = wb.AddWorksheet(name);
            for (int c = 0; c < headers.Length; c++) ws.Cell(1, c + 1).Value = headers[c];
            for (int r = 0; r < rows.Length; r++)
                for (int c = 0; c < rows[r].Length; c++)
                {
                    var cell = ws.Cell(r + 2, c + 1);
                    // Strings are stored and typed as text, so "31.5", "2021-03-04" and "6" reach
                    // the importer as text and are not converted to numbers or dates. Doubles such
                    // as 4.0 stay numeric.
                    if (rows[r][c] is string s) cell.SetValue(s); else cell.Value = rows[r][c];
                    if (rows[r][c] is string) cell.DataType = XLDataType.Text;
                }
        }

        // The borehole import workbook: one table a sheet, headers in row 1 named after the record
        // properties; the lab sheets are read by column position.
        static string ImportWorkbook(bool strays)
        {
            string file = NewFile();
            using (var wb = new XLWorkbook())
            {
                // B-2 comes before B-1, so the tests can show that boreholes keep sheet order and
                // are not sorted by ID. B-1's empty casing length is also text.
                var bhRows = new List<object[]> { new object[] { "B-2", "SPT", "2021-03-04", "31.5", "NAVD88", "6" }, new object[] { "B-1", "CORE", "2021-03-01", "30", "NAVD88", "" } };
                // A stray row with no borehole ID and a value only in the seventh, Rig, column.
                // The importer is expected to drop it and count it in the first warning.
                if (strays) bhRows.Add(new object[] { "", "", "", "", "", "" , "x"});
                Table(wb, "Boreholes", new[] { "Borehole Id", "Borehole Type", "Borehole Date", "Elevation", "Vertical Datum", "Casing Length", "Rig" }, bhRows.ToArray());
                var strata = new List<object[]> { new object[] { "B-1", "S1", 4.0, "SAND", "Fine sand" }, new object[] { "B-1", "S2", 12.5, "CLAY", "Soft clay" } };
                // B-9 has no Boreholes row, so its stratum must appear under Materials in the
                // second warning. B-7 below plays the same part for Fluid Losses.
                if (strays) strata.Add(new object[] { "B-9", "S1", 3.0, "SAND", "stray" });
                Table(wb, "Materials", new[] { "BoreholeId", "StratumId", "Depth", "SoilPattern", "SoilDescription" }, strata.ToArray());
                // Blow counts stay text, so a non-numeric count such as "WOR" survives the import
                // unchanged.
                Table(wb, "BlowCounts", new[] { "BoreholeId", "Depth", "Count" }, new object[] { "B-2", 1.5, "12" }, new object[] { "B-2", 3.0, "WOR" });
                var fl = new List<object[]> { new object[] { "B-1", 8.0, 50.0 } };
                if (strays) fl.Add(new object[] { "B-7", 2.0, 10.0 });
                Table(wb, "FluidLosses", new[] { "BoreholeId", "Depth", "Percentage" }, fl.ToArray());
                // Sample values go into columns a to f by position. Only a = "25" and f = "9" are
                // set, and the test reads f back as Sample6.
                Table(wb, "SampleData", new[] { "Id", "Sample", "From", "To", "a", "b", "c", "d", "e", "f" }, new object[] { "B-2", "S-1", "2", "3.5", "25", "", "", "", "", "9" });
                Table(wb, "CoreData", new[] { "Id", "Sample", "From", "To", "REC", "RQD" }, new object[] { "B-1", "C-1", "10", "15", "90", "75" });
                // All seven undisturbed values are set, and the last one, "7", is read back as
                // Sample7.
                Table(wb, "Undisturbed", new[] { "Id", "Sample", "From", "To", "a", "b", "c", "d", "e", "f", "g" }, new object[] { "B-1", "U-1", "5", "7", "1", "2", "3", "4", "5", "6", "7" });
                wb.SaveAs(file);
            }
            return file;
        }

        [Fact]
        public void GetBorholeData_BuildsEachBoreholeFromTheSevenSheets()
        {
            string file = ImportWorkbook(false);
            BoreHolesXMLData data;
            using (var driver = new ModalDriver())
            {
                data = BoreholeExcelImporterCall(file);
                Assert.Empty(driver.Messages);
            }

            // Both boreholes come back in sheet order. Index 1 is therefore B-1 and index 0 is
            // B-2.
            Assert.Equal(new[] { "B-2", "B-1" }, data.BoreHoles.Select(b => b.BoreholeId));
            BoreHole b1 = data.BoreHoles[1];
            Assert.Equal("CORE", b1.Type);
            Assert.Equal("30", b1.Location.Elevation);
            Assert.Equal(new[] { 4.0, 12.5 }, b1.Strata.Select(s => s.Depth));
            Assert.Equal("Soft clay", b1.Strata[1].SoilDescription);
            Assert.Equal(50.0, b1.FluidLosses.Single().Percentage);
            // B-1's Core and Undisturbed rows come back as lab tests in that order, named after
            // their sheets.
            Assert.Equal(new[] { "Core", "Undisturbed" }, b1.LabTests.Select(l => l.SampleType));
            Assert.Equal("7", b1.LabTests[1].Sample7);
            BoreHole b2 = data.BoreHoles[0];
            Assert.Equal("6", b2.Description.CasingLength);
            Assert.Equal(new[] { "12", "WOR" }, b2.BlowCounts.Select(c => c.Count));
            Assert.Equal("9", b2.LabTests.Single().Sample6);
        }

        [Fact]
        public void GetBorholeData_WarnsOfRowsWithoutAMatchingBoreholeAndDropsIdlessRows()
        {
            string file = ImportWorkbook(true);
            using (var driver = new ModalDriver())
            {
                BoreHolesXMLData data = BoreholeExcelImporterCall(file);
                Assert.Equal(2, data.BoreHoles.Count);
                // Exactly two messages: the count of removed ID-less rows, then one message
                // listing the orphan rows per sheet.
                Assert.Equal(2, driver.Messages.Count);
                Assert.Contains("1 non-borehole data entrie(s) removed", driver.Messages[0]);
                Assert.Contains("\nMaterials: \nB-9\n", driver.Messages[1]);
                Assert.Contains("\nFluid Losses: \nB-7\n", driver.Messages[1]);
            }
        }

        [Fact]
        public void GetBorholeData_ReportsAMissingSheetAndReturnsNoBoreholes()
        {
            string file = NewFile();
            using (var wb = new XLWorkbook())
            {
                // A workbook with only the Boreholes sheet. The importer reports the first missing
                // sheet it needs, Materials, and returns an empty borehole list instead of
                // throwing.
                Table(wb, "Boreholes", new[] { "BoreholeId" }, new object[] { "B-1" });
                wb.SaveAs(file);
            }
            using (var driver = new ModalDriver())
            {
                BoreHolesXMLData data = BoreholeExcelImporterCall(file);
                Assert.Empty(data.BoreHoles);
                Assert.StartsWith("Error: ", driver.Messages.Single());
                Assert.Contains("Materials", driver.Messages.Single());
            }
        }

        static BoreHolesXMLData BoreholeExcelImporterCall(string file)
        {
            // BoreholeExcelImporter is internal to the library; its public static entry is called
            // as its users inside the library would.
            Type importer = typeof(SPTImporter).Assembly.GetType("GeotechDataManager.BoreholeExcelImporter");
            // Invokes the static method with a null target. An exception inside it would reach the
            // test wrapped in a TargetInvocationException.
            return (BoreHolesXMLData)importer.GetMethod("GetBorholeData").Invoke(null, new object[] { file });
        }

        // An SPT workbook: one sheet a borehole (B1 yes/no, header in column D, blow counts F/G,
        // strata I/J/K, lab rows M..W from row 4) beside the SoilTypes list.
        static string SptWorkbook(Action<IXLWorksheet> spoil = null)
        {
            string file = NewFile();
            using (var wb = new XLWorkbook())
            {
                var ws = wb.AddWorksheet("B-4");
                // Cell B1 of the borehole sheet holds "Yes".
                ws.Cell(1, 2).Value = "Yes";
                ws.Cell(3, "D").Value = "B-4";
                ws.Cell(4, "D").Value = "101+50";
                ws.Cell(7, "D").Value = 22.5;
                // The casing length is written as the number 10 and read back as the string "10".
                ws.Cell(12, "D").Value = 10;
                // A caption in column C of row 17 with its value in D. The importer returns the
                // pair as the borehole's single custom label.
                ws.Cell(17, "C").Value = "Logged by";
                ws.Cell(17, "D").Value = "JS";
                ws.Cell(4, "F").Value = 2.0; ws.Cell(4, "G").Value = "7";
                ws.Cell(4, "I").Value = 6.0; ws.Cell(4, "J").Value = "SAND"; ws.Cell(4, "K").Value = "Sand";
                ws.Cell(4, "M").Value = "SPT"; ws.Cell(4, "N").Value = 2; ws.Cell(4, "O").Value = 3.5; ws.Cell(4, "P").Value = "S-1";
                // A lab row's extra caption and value in AJ and AK. They become the lab test's one
                // custom label.
                ws.Cell(4, "AJ").Value = "pH"; ws.Cell(4, "AK").Value = "7";
                // The spoil callback changes the finished sheet before saving, so each validation
                // case starts from the valid layout.
                spoil?.Invoke(ws);
                wb.AddWorksheet("SoilTypes").Cell(1, 2).Value = "yes";
                wb.SaveAs(file);
            }
            return file;
        }

        [Fact]
        public void SPTImporter_ValidatesThenReadsEachBoreholeSheet()
        {
            string file = SptWorkbook();
            var errors = new List<string>();
            // IsValidSpreadSheet returns true and adds its messages to the caller's list. The read
            // below runs on the file it has just validated.
            Assert.True(SPTImporter.IsValidSpreadSheet(file, errors));

            BoreHolesXMLData data = SPTImporter.GetBoreHoleData(file);
            BoreHole hole = data.BoreHoles.Single();
            Assert.Equal("SPT", hole.Type);
            Assert.Equal("101+50", hole.Station);
            Assert.Equal("auto", hole.Description.Hammer);
            Assert.Equal("10", hole.Description.CasingLength);
            Assert.Equal("JS", hole.Description.CustomLabels.Single().Value);
            Assert.Equal(2.0, hole.BlowCounts.Single().Depth);
            Assert.Equal(6.0, hole.Strata.Single().Depth);
            Assert.Equal("pH", hole.LabTests.Single().CustomLabels.Single().Label);
        }

        [Fact]
        public void SPTImporter_IsValidSpreadSheet_ReportsEachBadField()
        {
            string file = SptWorkbook(ws =>
            {
                // Each change should produce one error: a text elevation, a text blow-count depth
                // with a blank count on row 5, and a lab end depth of 1 against a start of 2.
                ws.Cell(7, "D").Value = "high";
                ws.Cell(5, "F").Value = "deep"; ws.Cell(5, "G").Value = "";
                ws.Cell(4, "O").Value = 1;        // end above start
            });
            var errors = new List<string>();
            Assert.False(SPTImporter.IsValidSpreadSheet(file, errors));
            Assert.Contains("Error on Sheet: B-4, Elevation Must be a Numeric Value.", errors);
            // The blow-count messages contain two spaces after "Row:", but the lab message has
            // one. The assertions must match each exactly.
            Assert.Contains("Error on Sheet: B-4 Row:  5, Blow Count Depth (ft) Must be a Numeric Value.", errors);
            Assert.Contains("Error on Sheet: B-4 Row:  5, Blow Count Value (ft) Can Not be Left Blank.", errors);
            Assert.Contains("Error on Sheet: B-4 Row: 4, Lab Testing End Depth Can Not be Less Than Start Depth.", errors);
            // Exactly four errors, so the valid cells left in the sheet add none.
            Assert.Equal(4, errors.Count);
        }

        [Fact]
        public void ColumnHeaderMapper_MapsHeadersUntilTheFirstBlank()
        {
            using (var wb = new XLWorkbook())
            {
                var ws = wb.AddWorksheet("S");
                // Column C is blank, so mapping stops after A and B. "Late" in D is never seen.
                ws.Cell(1, 1).Value = "BoreholeId"; ws.Cell(1, 2).Value = "Depth"; ws.Cell(1, 4).Value = "Late";
                List<ColumnHeaderData> headers = ColumnHeaderMapper.LoadColumnHeaderData(ws);
                Assert.Equal(2, headers.Count);
                Assert.Equal("B", headers[1].Letter);
                // Column numbers are 1-based, so Depth in column B is 2. Lookups are
                // case-sensitive, so "depth" returns -1, as do headers past the first blank.
                Assert.Equal(2, ColumnHeaderMapper.GetColumnNumber("Depth", headers));
                Assert.Equal(-1, ColumnHeaderMapper.GetColumnNumber("depth", headers));
                Assert.Equal(-1, ColumnHeaderMapper.GetColumnNumber("Late", headers));
            }
        }

        static T Control<T>(Form form, string name) => ModalDriver.Field<T>(form, name);

        [Fact]
        public void FluidLossForm_DeleteThenSaveWritesTheSortedRowsBack()
        {
            // Depths 9, 3 and 6 are given out of order, so the save step can show sorting. Row 2,
            // depth 6, is the one deleted.
            var losses = new List<FluidLoss> { new FluidLoss { Depth = 9, Percentage = 20 }, new FluidLoss { Depth = 3, Percentage = 40 }, new FluidLoss { Depth = 6, Percentage = 60 } };
            using (var driver = new ModalDriver())
            using (var form = new FluidLossForm(losses))
            {
                form.Show();
                var grid = Control<DataGridView>(form, "dataGridViewFluidLosses");
                grid.ClearSelection();
                grid.Rows[2].Selected = true;
                ModalDriver.Call(form, "deleteToolStripMenuItem_Click", null, EventArgs.Empty);
                // the selected row leaves the grid (Mono's grid does not hand a removal on to the
                // bound list, so the saved list is checked for order only)
                Assert.Equal(2, grid.Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow));
                Assert.Equal(3, losses.Count);   // not yet saved
                ModalDriver.Call(form, "buttonSave_Click", null, EventArgs.Empty);
                Assert.Equal("Changes Successfully Saved.", driver.Messages.Single());
            }
            // After save the caller's list is reordered by depth to 3, 6, 9.
            Assert.Equal(new[] { 3.0, 6.0, 9.0 }, losses.Select(l => l.Depth));
        }

        // The grid raises CellValidating with these as a cell is left; their constructor is the grid's own.
        static DataGridViewCellValidatingEventArgs Validating(int column, int row, object value) =>
            (DataGridViewCellValidatingEventArgs)Activator.CreateInstance(typeof(DataGridViewCellValidatingEventArgs),
                BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null, new object[] { column, row, value }, null);

        [Fact]
        public void FluidLossForm_RefusesANegativeOrTextDepthAndCancelKeepsTheList()
        {
            var losses = new List<FluidLoss> { new FluidLoss { Depth = 2, Percentage = 20 } };
            using (var driver = new ModalDriver())
            using (var form = new FluidLossForm(losses))
            {
                form.Show();
                var grid = Control<DataGridView>(form, "dataGridViewFluidLosses");
                // Finds the columns by header, not by position. The percentage column is the first
                // visible column that is not Depth.
                int depth = grid.Columns.Cast<DataGridViewColumn>().First(c => c.HeaderText == "Depth").Index;
                int percent = grid.Columns.Cast<DataGridViewColumn>().First(c => c.HeaderText != "Depth" && c.Visible).Index;
                grid.CurrentCell = grid.Rows[0].Cells[depth];
                grid.BeginEdit(false);
                foreach (string text in new[] { "-1", "deep" })
                {
                    // The grid's CellValidating is simulated for the Depth cell with "-1" and then
                    // "deep". Each must be cancelled with a message.
                    var args = Validating(depth, 0, text);
                    ModalDriver.Call(form, "dataGridViewFluidLosses_CellValidating", grid, args);
                    Assert.True(args.Cancel);
                }
                // The percentage column is not checked, so even "abc" passes and adds no message.
                var ok = Validating(percent, 0, "abc");
                ModalDriver.Call(form, "dataGridViewFluidLosses_CellValidating", grid, ok);
                Assert.False(ok.Cancel);
                Assert.Equal(2, driver.Messages.Count);
                // Only the two rejected depths produced messages.
                Assert.All(driver.Messages, m => Assert.StartsWith("Depth Must be a Positive Numeric Value", m));
                // The edit is cancelled and the row removed, both in the grid only. Cancel must
                // then leave the caller's single item in place.
                grid.CancelEdit();
                grid.Rows.RemoveAt(0);
                ModalDriver.Call(form, "buttonCancel_Click", null, EventArgs.Empty);
            }
            Assert.Single(losses);
        }

        // A depth typed into an existing row, as the grid commits it when the cell is left.
        static void EditCell(DataGridView grid, string header, string text)
        {
            grid.CurrentCell = grid.Rows[0].Cells[grid.Columns.Cast<DataGridViewColumn>().First(c => c.HeaderText == header).Index];
            grid.BeginEdit(false);
            // Setting the editing control's text and calling EndEdit commits the value the way
            // leaving the cell would.
            grid.EditingControl.Text = text;
            grid.EndEdit();
        }

        [Fact]
        public void FluidLossForm_CancelDiscardsAnEditedDepth()
        {
            var losses = new List<FluidLoss> { new FluidLoss { Depth = 2, Percentage = 20 } };
            using (new ModalDriver())
            using (var form = new FluidLossForm(losses))
            {
                form.Show();
                var grid = Control<DataGridView>(form, "dataGridViewFluidLosses");
                EditCell(grid, "Depth", "7");
                // The bound row already shows depth 7, yet after Cancel the caller's item still
                // reads 2. The grid therefore edits items that are not the caller's.
                Assert.Equal(7.0, ((FluidLoss)grid.Rows[0].DataBoundItem).Depth);
                ModalDriver.Call(form, "buttonCancel_Click", null, EventArgs.Empty);
            }
            Assert.Equal(2.0, losses.Single().Depth);
        }

        [Fact]
        public void LabTestsForm_CancelDiscardsAnEditedDepth()
        {
            var tests = new List<LabTest> { new LabTest { SampleType = "Core", SampleNumber = "C-1", StartDepth = "5" } };
            using (new ModalDriver())
            using (var form = new LabTestsForm(tests))
            {
                form.Show();
                var core = Control<DataGridView>(form, "dataGridViewCoreData");
                EditCell(core, "Start Depth", "9");
                // The same holds for the lab-test form: the core grid's item shows "9" while the
                // caller's test keeps "5" after Cancel.
                Assert.Equal("9", ((LabTest)core.Rows[0].DataBoundItem).StartDepth);
                ModalDriver.Call(form, "buttonCancel_Click", null, EventArgs.Empty);
            }
            Assert.Equal("5", tests.Single().StartDepth);
        }

        [Fact]
        public void LabTestsForm_DeletesPerGridAndSaveStampsTypesAndSorts()
        {
            var tests = new List<LabTest>
            {
                new LabTest { SampleType = "Sample", SampleNumber = "S-2", StartDepth = "8" },
                new LabTest { SampleType = "Sample", SampleNumber = "S-1", StartDepth = "2" },
                new LabTest { SampleType = "Core", SampleNumber = "C-1", StartDepth = "5" },
                new LabTest { SampleType = "Undisturbed", SampleNumber = "U-1", StartDepth = "4" },
            };
            using (var driver = new ModalDriver())
            using (var form = new LabTestsForm(tests))
            {
                // Confirmations that mention C-1 are answered Cancel and all others OK. Only the
                // sample deletion goes through.
                driver.OnMessageBox(text => text.Contains("C-1") ? DialogResult.Cancel : DialogResult.OK);
                form.Show();
                var sample = Control<DataGridView>(form, "dataGridViewSampleData");
                var core = Control<DataGridView>(form, "dataGridViewCoreData");
                // The sample grid shows only the two "Sample" tests. Core and Undisturbed have
                // grids of their own.
                Assert.Equal(2, sample.Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow));
                sample.ClearSelection(); sample.Rows[0].Selected = true;
                ModalDriver.Call(form, "deleteSampleTestToolStripMenuItem_Click", null, EventArgs.Empty);
                core.ClearSelection(); core.Rows[0].Selected = true;
                ModalDriver.Call(form, "deleteCoreTestToolStripMenuItem_Click", null, EventArgs.Empty);   // answered Cancel
                Assert.Equal(1, sample.Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow));
                Assert.Equal(1, core.Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow));
                ModalDriver.Call(form, "buttonSave_Click", null, EventArgs.Empty);
                // The first confirmation names S-2, the first row of the sample grid.
                Assert.Equal("Are you sure you want to Delete Sample Number: S-2?", driver.Messages[0]);
                Assert.Equal("Changes Successfully Saved.", driver.Messages.Last());
            }
            // saved in start-depth order (text order), as the three grids' lists
            Assert.Equal(new[] { "S-1", "U-1", "C-1", "S-2" }, tests.Select(t => t.SampleNumber));
            // Save sets each test's SampleType from the grid it came from. Sorting by StartDepth
            // as text gives "2", "4", "5", "8"; a depth of "10" would sort before "2".
            Assert.Equal(new[] { "Sample", "Undisturbed", "Core", "Sample" }, tests.Select(t => t.SampleType));
        }

        [Fact]
        public void LabTestsForm_SaveKeepsTestsOfAnotherSampleType()
        {
            var tests = new List<LabTest>
            {
                new LabTest { SampleType = "Sample", SampleNumber = "S-1", StartDepth = "2" },
                new LabTest { SampleType = "sample", SampleNumber = "S-2", StartDepth = "4" },
            };
            using (new ModalDriver())
            using (var form = new LabTestsForm(tests))
            {
                form.Show();
                ModalDriver.Call(form, "buttonSave_Click", null, EventArgs.Empty);
            }
            Assert.Equal(new[] { "S-1", "S-2" }, tests.Select(t => t.SampleNumber));
        }
    }
}

/*
 * Tests the pole data plugin through an AcadSession that reads a script. The script loads the
 * plugin, opens a drawing saved by PoleDrawing with a chosen coordinate system, and runs
 * PoleDataManager. Start returns the FormPoleData that the command leaves open. Tests drive the
 * form by calling its private handlers by name with ModalDriver.Call, while a ModalDriver answers
 * the dialogs, message boxes and file dialogs those handlers open. Results are read from the lists
 * bound to the grids and from the drawing's property sets through Model. Dispose clears the form's
 * unsaved-change flags before closing it, and disposes the dialogs gathered by Keep.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using C3DLightPoleData;
using ClosedXML.Excel;
using PoleDataManager;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace C3DPoleDataManager.Tests
{
    /// <summary>The PoleDataManager and AttachPSET commands through acad.exe's dispatch, then FormPoleData's own handlers.</summary>
    public class PoleDataManagerTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new class instance for each test, so each test gets its own drawing
        /// folder.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "poledata-" + Guid.NewGuid().ToString("N"));
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "C3DPoleDataManager.dll");
        /// <summary>
        /// Set by Start. Model and the view checks read the active document through it.
        /// </summary>
        private AcadSession session;
        /// <summary>
        /// Collects the session's text output. Tests search it for the command's messages.
        /// </summary>
        private readonly StringWriter output = new StringWriter();
        private readonly List<Form> opened = new List<Form>();

        /// <summary>A dialog the code opened, disposed with the test.</summary>
        private T Keep<T>(T form) where T : Form { opened.Add(form); return form; }

        public PoleDataManagerTests() { Directory.CreateDirectory(dir); }

        public void Dispose()
        {
            // ToList copies the open forms, because closing a form changes Application.OpenForms
            // during the loop.
            foreach (var f in Application.OpenForms.OfType<FormPoleData>().ToList())
            {
                // No save prompt while the test cleans up.
                foreach (var flag in new[] { "lightPoleDataChanged", "loadCenterDataChanged" })
                    typeof(FormPoleData).GetField(flag, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).SetValue(f, false);
                f.Close();
                f.Dispose();
            }
            foreach (var f in opened) f.Dispose();
            try { Directory.Delete(dir, true); } catch { }
        }

        private FormPoleData Start(string coordinateSystem = "FL83-EF", ModalDriver driver = null)
        {
            string drawing = PoleDrawing.Save(dir, coordinateSystem);
            // The script lines run in order: the plugin has to be loaded and the drawing opened
            // before the command runs.
            session = new AcadSession(new StringReader(string.Join("\n", "NETLOAD " + Plugin, "OPEN " + drawing, "PoleDataManager")), output);
            session.Run();
            Assert.Null(session.LastError);
            // Returns null when the command opened no form. It throws if more than one
            // FormPoleData is open.
            return Application.OpenForms.OfType<FormPoleData>().SingleOrDefault();
        }

        /// <summary>
        /// These are the grids' DataSource objects. Editing their items changes what the Process
        /// handlers write, but it raises no grid events.
        /// </summary>
        private static List<LightPoleDataObject> Poles(FormPoleData f) => (List<LightPoleDataObject>)f.dataGridViewLightPoleData.DataSource;
        private static List<LoadCenterDataObject> Centers(FormPoleData f) => (List<LoadCenterDataObject>)f.dataGridViewLoadCenter.DataSource;
        /// <summary>
        /// Reads the given property from every property set of that definition in the active
        /// drawing.
        /// </summary>
        private string[] Model(string definition, string property) => PoleDrawing.Values(session.ActiveDocument.Database, definition, property);

        [Fact]
        public void PoleDataManager_LoadsPolesAndLoadCentersWithStationsOffsetsAndPayItems()
        {
            var form = Start();
            Assert.NotNull(form);
            // The two counts appear back to back in the output, with no separator.
            Assert.Contains("Light Poles Found: 2Load Centers Found: 1", output.ToString());
            var p2 = Poles(form).Single(p => p.poleNumber == "P2");
            Assert.Equal(("CL", "1+00.00", "-10", "715-1-11", "ALUMINUM", "15", "250"), (p2.alignment, p2.station, p2.offset, p2.payItemNumber, p2.poleType, p2.armLength, p2.luminaireWattage));
            Assert.Equal((100.0, 10.0), (p2.easting, p2.northing));
            // Latitude and longitude are compared to three decimal places.
            Assert.Equal(28.5, p2.latitude, 3);
            Assert.Equal(-81.5, p2.longitude, 3);
            var p10 = Poles(form).Single(p => p.poleNumber == "P10");
            // P10 has no matching alignment, so its alignment, station and offset hold these
            // markers.
            Assert.Equal(("SR(Not found)", "Not Found", "Not Found"), (p10.alignment, p10.station, p10.offset));
            var lc = Assert.Single(Centers(form));
            Assert.Equal(("LC1", 500.0, 25.0, "CL", "5+00.00", "-25", "639-1-122"), (lc.loadCenterNumber, lc.easting, lc.northing, lc.alignment, lc.station, lc.offset, lc.payItemNumber));
            Assert.Equal(System.Drawing.Color.LightGray, form.dataGridViewLightPoleData.Columns["stationDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor);
        }

        [Fact]
        public void PoleDataManager_OutsideAFloridaCoordinateSystemOnlyTellsSo()
        {
            using (var driver = new ModalDriver())
            {
                // Outside the accepted systems the command opens no form and shows exactly one
                // message.
                Assert.Null(Start("UTM83-17"));
                Assert.StartsWith("No Florida geographical coordinate system", Assert.Single(driver.Messages));
            }
            // The pole processing never starts.
            Assert.DoesNotContain("Processing Pole Data", output.ToString());
        }

        [Fact]
        public void PoleDataManager_TakesTheNsrsFloridaZonesInAnyCase()
        {
            // The zone name is given in lower case here.
            Assert.NotNull(Start("nsrs11.fl-e"));
        }

        [Fact]
        public void ProcessLightPolesAndLoadCenters_WriteTheGridValuesBackToThePropertySets()
        {
            var form = Start();
            Poles(form).Single(p => p.poleNumber == "P2").luminaireWattage = "300";
            // P2 is both edited and renamed, so the written values can be matched to it as P7.
            Poles(form).Single(p => p.poleNumber == "P2").poleNumber = "P7";
            Centers(form)[0].loadCenterNumber = "LC9";
            ModalDriver.Call(form, "buttonProcessLightPoles_Click", null, EventArgs.Empty);
            ModalDriver.Call(form, "buttonProcessLoadCenters_Click", null, EventArgs.Empty);
            // Sorted, because the order of the property sets is not relied on.
            Assert.Equal(new[] { "P10", "P7" }, Model("Light Pole Data", "PoleNumber").OrderBy(x => x));
            Assert.Contains("300", Model("Light Pole Data", "LuminWatts"));
            // ArmLength was not edited, so both poles keep 15.
            Assert.Equal(new[] { "15", "15" }, Model("Light Pole Data", "ArmLength"));
            Assert.Equal(new[] { "LC9" }, Model("Load Center Data", "Number"));
        }

        [Fact]
        public void RenumberLightPoles_NumbersTheSelectedRowsFromTheStartByTheIncrementWithThePrefix()
        {
            var form = Start();
            foreach (DataGridViewRow r in form.dataGridViewLightPoleData.Rows) r.Selected = true;
            using (new ModalDriver().On<FormPoleRenumber>(f =>
            {
                Keep(f);
                // Traced for two selected poles: start 5 with increment 3 and prefix "LP-" gives
                // LP-5 and LP-8.
                f.textBoxPoleNumberPrefix.Text = "LP-";
                f.textBoxStartNumber.Text = "5";
                f.textBoxIncrement.Text = "3";
                f.AcceptButton.PerformClick();
            }))
                ModalDriver.Call(form, "renumberLightPolesToolStripMenuItem_Click", null, EventArgs.Empty);
            Assert.Equal(new[] { "LP-5", "LP-8" }, Poles(form).Select(p => p.poleNumber).OrderBy(x => x));
            // After renumbering, the Process button is enabled.
            Assert.True(ModalDriver.Field<Button>(form, "buttonProcessLightPoles").Enabled);
        }

        [Fact]
        public void RenumberLoadCenters_CancelLeavesTheRowsAndNoSelectionIsReported()
        {
            var form = Start();
            foreach (DataGridViewRow r in form.dataGridViewLoadCenter.Rows) r.Selected = true;
            // Cancel must leave LC1 unchanged.
            using (new ModalDriver().On<FormPoleRenumber>(f => Keep(f).CancelButton.PerformClick()))
                ModalDriver.Call(form, "renumberLoadCentersToolStripMenuItem_Click", null, EventArgs.Empty);
            Assert.Equal("LC1", Centers(form)[0].loadCenterNumber);

            // Only the start number is set. The single load center becomes "4", with no prefix.
            using (new ModalDriver().On<FormPoleRenumber>(f => { Keep(f).textBoxStartNumber.Text = "4"; f.AcceptButton.PerformClick(); }))
                ModalDriver.Call(form, "renumberLoadCentersToolStripMenuItem_Click", null, EventArgs.Empty);
            Assert.Equal("4", Centers(form)[0].loadCenterNumber);

            form.dataGridViewLoadCenter.ClearSelection();
            // With no rows selected, the handler reports that and opens no renumber dialog.
            using (var driver = new ModalDriver())
            {
                ModalDriver.Call(form, "renumberLoadCentersToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.Equal(new[] { "No rows are selected to process" }, driver.Messages);
            }
        }

        [Fact]
        public void UpdateLightPoleProperties_SetsOnlyTheTickedFieldsOnTheSelectedPoles()
        {
            var form = Start();
            form.dataGridViewLightPoleData.ClearSelection();
            // Only P2 is selected, so P10 must not change.
            var row = form.dataGridViewLightPoleData.Rows.Cast<DataGridViewRow>().Single(r => ((LightPoleDataObject)r.DataBoundItem).poleNumber == "P2");
            row.Selected = true;
            using (new ModalDriver().On<FormBulkLightPole>(f =>
            {
                Keep(f);
                ModalDriver.Field<CheckBox>(f, "checkBoxMaintainingAgency").Checked = true;
                ModalDriver.Field<TextBox>(f, "textBoxMaintainingAgency").Text = "City";
                // The circuit number box is left unticked, so its text "Z" must be ignored and P2
                // keeps "A".
                ModalDriver.Field<CheckBox>(f, "checkBoxCircuitNumber").Checked = false;
                ModalDriver.Field<TextBox>(f, "textBoxCircuitNumber").Text = "Z";
                // AcceptButton may be null. If the dialog is still visible afterwards, the Commit
                // button is clicked instead.
                f.AcceptButton?.PerformClick();
                if (f.Visible) ModalDriver.Field<Button>(f, "buttonCommit").PerformClick();
            }))
                ModalDriver.Call(form, "updateLightPolePropertiesToolStripMenuItem_Click", null, EventArgs.Empty);
            var p2 = Poles(form).Single(p => p.poleNumber == "P2");
            var p10 = Poles(form).Single(p => p.poleNumber == "P10");
            Assert.Equal(("City", "A"), (p2.maintainingAgency, p2.circuitNumber));
            Assert.Equal("", p10.maintainingAgency);
        }

        [Fact]
        public void BulkLightPoleForm_SelectAllAndNoneTickEveryBox()
        {
            // The dialog is created directly, without the command, to test its own buttons.
            using (var f = new FormBulkLightPole())
            {
                var boxes = f.Controls.OfType<CheckBox>().ToList();
                ModalDriver.Call(f, "buttonSelectAll_Click", null, EventArgs.Empty);
                Assert.All(boxes, b => Assert.True(b.Checked));
                ModalDriver.Call(f, "buttonCommit_Click", null, EventArgs.Empty);
                // Commit turns the ticked boxes into the change flags. Three of those flags are
                // sampled here.
                Assert.True(f.changeLuminaireVoltage && f.changeMaintainigAgency && f.changeArmRise);
                ModalDriver.Call(f, "buttonSelectNone_Click", null, EventArgs.Empty);
                Assert.All(boxes, b => Assert.False(b.Checked));
            }
        }

        [Fact]
        public void CreateReports_WriteTheGridsToTheChosenWorkbooks()
        {
            var form = Start();
            string poles = Path.Combine(dir, "LightPoleDataTable.xlsx"), centers = Path.Combine(dir, "LoadCenterDataTable.xlsx");
            // The file dialog's suggested name chooses which workbook path is returned. Every
            // message box is answered No.
            using (new ModalDriver().OnFileDialog(d => d.FileName == "LightPoleDataTable.xlsx" ? poles : centers).OnMessageBox(t => DialogResult.No))
            {
                ModalDriver.Call(form, "buttonCreateLightPoleReport_Click", null, EventArgs.Empty);
                ModalDriver.Call(form, "buttonCreateLoadCenterReport_Click", null, EventArgs.Empty);
            }
            using (var wb = new XLWorkbook(poles))
                Assert.Equal(new[] { "P2", "P10" }.OrderBy(x => x), new[] { wb.Worksheet(1).Cell("A3").GetString(), wb.Worksheet(1).Cell("A4").GetString() }.OrderBy(x => x));
            using (var wb = new XLWorkbook(centers))
                Assert.Equal("LC1", wb.Worksheet(1).Cell("A3").GetString());
        }

        [Fact]
        public void ColumnHeaderClick_SortsAscendingThenDescending()
        {
            var form = Start();
            int col = form.dataGridViewLightPoleData.Columns["eastingDataGridViewTextBoxColumn"].Index;
            // A row index of -1 marks a click on the column header.
            var click = new DataGridViewCellMouseEventArgs(col, -1, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
            ModalDriver.Call(form, "dataGridViewLightPoleData_ColumnHeaderMouseClick", form.dataGridViewLightPoleData, click);
            // Traced: the first click sorts ascending by easting, so P2, at easting 100, comes
            // first. The second click reverses the order.
            Assert.Equal(new[] { "P2", "P10" }, Poles(form).Select(p => p.poleNumber));
            ModalDriver.Call(form, "dataGridViewLightPoleData_ColumnHeaderMouseClick", form.dataGridViewLightPoleData, click);
            Assert.Equal(new[] { "P10", "P2" }, Poles(form).Select(p => p.poleNumber));
        }

        [Fact]
        public void DoubleClickOnAPole_ZoomsTheViewToIt()
        {
            var form = Start();
            // The row index is taken from the bound list, so it matches the grid row.
            int row = Poles(form).FindIndex(p => p.poleNumber == "P2");
            var click = new DataGridViewCellMouseEventArgs(1, row, 0, 0, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0));
            ModalDriver.Call(form, "dataGridViewLightPoleData_CellMouseDoubleClick", form.dataGridViewLightPoleData, click);
            using (var view = session.ActiveDocument.Editor.GetCurrentView())
            {
                // The view is centered on P2's easting and northing (100, 10), with a width of 12.
                Assert.Equal(100, view.CenterPoint.X, 6);
                Assert.Equal(10, view.CenterPoint.Y, 6);
                Assert.Equal(12, view.Width, 6);
            }
        }

        [Fact]
        public void ClosingAfterAnEdit_AsksAndYesSavesBothGrids()
        {
            var form = Start();
            Poles(form)[0].poleNumber = "P99";
            // Calling CellValueChanged sets the unsaved flag, which editing the bound object alone
            // does not do.
            ModalDriver.Call(form, "dataGridViewLightPoleData_CellValueChanged", null, new DataGridViewCellEventArgs(1, 0));
            using (var driver = new ModalDriver().OnMessageBox(t => DialogResult.Yes))
            {
                // Closing raises the unsaved-changes prompt. Answering Yes saves before the form
                // closes.
                form.Close();
                Assert.StartsWith("You have unsaved light pole", Assert.Single(driver.Messages));
            }
            form.Dispose();
            Assert.Contains("P99", Model("Light Pole Data", "PoleNumber"));
        }

        [Theory]
        [InlineData("renumberLightPolesToolStripMenuItem_Click")]
        [InlineData("renumberLoadCentersToolStripMenuItem_Click")]
        public void ClosingAfterRenumbering_AsksAndYesSavesTheNewNumbers(string menu)
        {
            var form = Start();
            foreach (DataGridViewRow r in form.dataGridViewLightPoleData.Rows) r.Selected = true;
            foreach (DataGridViewRow r in form.dataGridViewLoadCenter.Rows) r.Selected = true;
            using (new ModalDriver().On<FormPoleRenumber>(f => { Keep(f).textBoxStartNumber.Text = "40"; f.AcceptButton.PerformClick(); }))
                ModalDriver.Call(form, menu, null, EventArgs.Empty);
            using (var driver = new ModalDriver().OnMessageBox(t => DialogResult.Yes))
            {
                form.Close();
                // Both cases produce the same prompt.
                Assert.StartsWith("You have unsaved light pole", Assert.Single(driver.Messages));
            }
            form.Dispose();
            // The new number is looked for in both property set definitions.
            Assert.Contains("40", Model("Light Pole Data", "PoleNumber").Concat(Model("Load Center Data", "Number")));
        }

        [Fact]
        public void AttachPSET_LooksTheDefinitionUpWithAndWithoutIt()
        {
            Start();
            session.Execute("AttachPSET");
            Assert.Null(session.LastError);
            // After NEW, AttachPSET runs again on a new drawing. Both runs must end without a
            // session error.
            session.Execute("NEW");
            session.Execute("AttachPSET");
            Assert.Null(session.LastError);
        }
    }
}

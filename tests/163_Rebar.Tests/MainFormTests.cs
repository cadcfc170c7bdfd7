/*
 * Exercises the rebar editor's MainForm through its private handlers and helper methods, called by
 * name through ModalDriver.Call, while ModalDriver answers the dialogs those handlers open. Each
 * test starts from a freshly shown form and its own temp folder. Helpers build structures and
 * units through the same menu handlers a user would trigger, type bar rows into the card grid and
 * save them into the form's unit list. Results are checked in the tree, the grid, and the private
 * allUnits list read with ModalDriver.Field. They are also checked in the XML, workbook and import
 * files the handlers read or write. Dispose clears the form's changes flag before closing, so
 * closing does not raise the save prompt shown in the closing test.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ClosedXML.Excel;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Rebar.Tests
{
    /// <summary>The editor's menus, grid and files, through MainForm's own handlers; ModalDriver answers its dialogs.</summary>
    public class MainFormTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "rebar-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// A new MainForm for each test, because xUnit creates the class once per test.
        /// </summary>
        private readonly MainForm form = new MainForm();

        public MainFormTests()
        {
            Directory.CreateDirectory(dir);
            // Mono's file dialogs open in the desktop folder and refuse any answer while it is missing.
            Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Desktop"));
            // Shown before any handler runs, so the form and its controls have window handles when
            // handlers open dialogs over it.
            form.Show();
        }

        public void Dispose()
        {
            typeof(MainForm).GetField("changes", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).SetValue(form, false);
            form.Close();
            form.Dispose();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// The unit tree and the card grid, taken from the form's private fields by name.
        /// </summary>
        private TreeView Tree => ModalDriver.Field<TreeView>(form, "TVunits");
        private DataGridView Grid => ModalDriver.Field<DataGridView>(form, "DGVCards");

        /// <summary>
        /// Invokes a handler by name with the form as sender and empty event args, as a menu click
        /// would.
        /// </summary>
        private void Click(string handler) => ModalDriver.Call(form, handler, form, EventArgs.Empty);

        /// <summary>
        /// Fills the first text box with the name and, when a count is given, the first
        /// NumericUpDown, then clicks the accept button. The work is queued with BeginInvoke so
        /// that it runs once the dialog's message loop has started under ShowDialog.
        /// </summary>
        private static void Answer(Form f, string name, int? count = null)
        {
            f.BeginInvoke(new Action(() =>
            {
                f.Controls.OfType<TextBox>().First().Text = name;
                NumericUpDown number = f.Controls.OfType<NumericUpDown>().FirstOrDefault();
                // Without a count the spinner keeps its default value; CreateStructure passes no
                // count.
                if (count.HasValue) number.Value = count.Value;
                ((Button)f.AcceptButton).PerformClick();
            }));
        }

        private void CreateStructure(string name)
        {
            // UnitForm takes only a name; the new structure becomes a root node of the tree.
            using (new ModalDriver().On<UnitForm>(f => Answer(f, name)))
                Click("createUnitToolStripMenuItem_Click");
        }

        private void AddUnit(string structure, string name, int count)
        {
            // The structure node is selected before the add-unit handler runs; a unit named Wall
            // with count 2 then shows as Wall[2].
            Tree.SelectedNode = Tree.Nodes.Cast<TreeNode>().First(n => n.Text == structure);
            using (new ModalDriver().On<SubUnitForm>(f => Answer(f, name, count)))
                Click("addSubUnitToolStripMenuItem_Click");
        }

        private void SelectUnit(string structure, string unitText)
        {
            // Units are found by their node text, which includes the count in brackets, such as
            // Wing[3].
            Tree.SelectedNode = Tree.Nodes.Cast<TreeNode>().First(n => n.Text == structure).Nodes.Cast<TreeNode>().First(n => n.Text == unitText);
        }

        /// <summary>Types a bar row into the grid (columns BarSize to O) and saves the unit's cards as the program does.</summary>
        private void AddBar(string size, string mark, string bars, string type, string b)
        {
            // Rows.Add returns the new row's index, which the read-only and maximum-column updates
            // take before the cards are saved.
            int row = Grid.Rows.Add(size, mark, bars, type, "0", "0", "0", b);
            ModalDriver.Call(form, "UpdateCellsThatAreReadOnly", row);
            ModalDriver.Call(form, "UpdateMaxCellsThatAreReadonly", row);
            ModalDriver.Call(form, "SaveCardsForSubUnit", Tree.SelectedNode);
        }

        /// <summary>
        /// Flattens two levels: each structure's text, followed by its units indented by two
        /// spaces, e.g. Bridge then "  Wall[2]".
        /// </summary>
        private string[] TreeTexts() => Tree.Nodes.Cast<TreeNode>().SelectMany(n => new[] { n.Text }.Concat(n.Nodes.Cast<TreeNode>().Select(c => "  " + c.Text))).ToArray();

        [Fact]
        public void StructureMenusBuildRenameMoveAndDeleteTheTree()
        {
            CreateStructure("Bridge");
            AddUnit("Bridge", "Wall", 2);
            AddUnit("Bridge", "Slab", 1);
            Assert.Equal(new[] { "Bridge", "  Wall[2]", "  Slab[1]" }, TreeTexts());

            SelectUnit("Bridge", "Wall[2]");
            // RenameForm receives both a new name and a new count, so Wall[2] becomes Wing[3].
            using (new ModalDriver().On<RenameForm>(f => Answer(f, "Wing", 3)))
                Click("renameSubUnitToolStripMenuItem_Click");
            Assert.Equal(new[] { "Bridge", "  Wing[3]", "  Slab[1]" }, TreeTexts());

            SelectUnit("Bridge", "Wing[3]");
            // Moving the first unit down swaps it with the one below it.
            Click("moveSubUnitLocationDownToolStripMenuItem_Click");
            Assert.Equal(new[] { "Bridge", "  Slab[1]", "  Wing[3]" }, TreeTexts());

            SelectUnit("Bridge", "Slab[1]");
            Click("deleteSubUnitToolStripMenuItem_Click");
            Assert.Equal(new[] { "Bridge", "  Wing[3]" }, TreeTexts());
        }

        [Fact]
        public void CreateStructureRefusesANameInUse()
        {
            CreateStructure("Bridge");
            // OK is clicked with a name already in use, which is refused with a message. The
            // dialog stays open, so a second queued BeginInvoke, which runs after the refusal,
            // cancels it.
            ModalDriver driver = new ModalDriver().On<UnitForm>(f => f.BeginInvoke(new Action(() =>
            {
                f.Controls.OfType<TextBox>().First().Text = "Bridge";
                ((Button)f.AcceptButton).PerformClick();
                f.BeginInvoke(new Action(() => ((Button)f.CancelButton).PerformClick()));
            })));
            using (driver)
                Click("createUnitToolStripMenuItem_Click");
            // The driver captured the refusal text, and the tree still holds only the first
            // structure.
            Assert.Equal(new[] { "Bridge already exists." }, driver.Messages);
            Assert.Equal(new[] { "Bridge" }, TreeTexts());
        }

        [Fact]
        public void SaveThenOpenBringsBackStructuresUnitsAndCards()
        {
            CreateStructure("Culvert");
            AddUnit("Culvert", "Barrel", 4);
            SelectUnit("Culvert", "Barrel[4]");
            AddBar("5", "A1", "10", "1", "12.5");
            string file = Path.Combine(dir, "job.xml");
            // The save dialog is answered with a path inside the temp folder.
            using (new ModalDriver().OnFileDialog(d => file))
                Click("saveToolStripMenuItem_Click");
            // The saved XML carries the bar's mark as a Designation element.
            Assert.Contains("<Designation>A1</Designation>", File.ReadAllText(file));

            // If clearing asks through SavedForm, No is clicked to go on without saving.
            using (new ModalDriver().On<SavedForm>(f => f.BeginInvoke(new Action(() => f.Controls.OfType<Button>().First(b => b.Text == "No").PerformClick()))))
                Click("clearToolStripMenuItem_Click");
            // Clearing leaves the default placeholder structure with one unit of count 1.
            Assert.Equal(new[] { "Your Unit - Right Click to Edit", "  Your Subunit/Location - Right Click to Edit[1]" }, TreeTexts());

            // Loading hooks both the file dialog and a possible SavedForm prompt, which is
            // answered No.
            using (new ModalDriver().OnFileDialog(d => file).On<SavedForm>(f => f.BeginInvoke(new Action(() => f.Controls.OfType<Button>().First(b => b.Text == "No").PerformClick()))))
                Click("loadToolStripMenuItem_Click");
            Assert.Equal(new[] { "Culvert", "  Barrel[4]" }, TreeTexts());
            SelectUnit("Culvert", "Barrel[4]");
            Assert.Equal("A1", Grid.Rows[0].Cells["Designation"].Value);
            Assert.Equal("12.5", Grid.Rows[0].Cells["B"].Value?.ToString());
        }

        [Fact]
        public void BarTypeUnlocksItsLegsClearsTheOthersAndGivesTheBarLength()
        {
            CreateStructure("Wall");
            AddUnit("Wall", "Stem", 1);
            SelectUnit("Wall", "Stem[1]");
            // Ten values: size 5, mark B1, bar count x, type 1, three zeros, B of 10.25, an empty
            // column and 3.
            int row = Grid.Rows.Add("5", "B1", "x", "1", "0", "0", "0", "10.25", "", "3");
            ModalDriver.Call(form, "UpdateCellsThatAreReadOnly", row);
            // Bar type 1 leaves B editable, and locks and empties C.
            Assert.False(Grid.Rows[row].Cells["B"].ReadOnly);
            Assert.True(Grid.Rows[row].Cells["C"].ReadOnly);
            Assert.Equal("", Grid.Rows[row].Cells["C"].Value?.ToString() ?? "");

            ModalDriver.Call(form, "SaveCardsForSubUnit", Tree.SelectedNode);
            // The bar count "x" is no whole number: it is cleared in the grid and read as 0.
            Assert.Equal("", Grid.Rows[row].Cells["NoBars"].Value);
            // The saved card, read from the form's private allUnits list.
            Unit unit = ModalDriver.Field<System.Collections.Generic.List<Unit>>(form, "allUnits").Single(u => u.Name == "Wall");
            Card card = unit.SubUnits.Single().Cards.Single();
            Assert.Equal(0, card.NumberOfBars);
            Assert.Equal("10.25", card.TotalLength);
            Assert.True(card.isBlankC);
        }

        [Fact]
        public void BarLengthAddsNothingForAnEndWithoutABend()
        {
            CreateStructure("Wall");
            AddUnit("Wall", "Stem", 1);
            SelectUnit("Wall", "Stem[1]");
            // Type 4 with a B of 2 and 3 in the tenth column; the expected total length is 10.
            int row = Grid.Rows.Add("5", "C1", "4", "4", "0", "0", "0", "2", "", "3");
            ModalDriver.Call(form, "UpdateCellsThatAreReadOnly", row);
            ModalDriver.Call(form, "SaveCardsForSubUnit", Tree.SelectedNode);

            Unit unit = ModalDriver.Field<System.Collections.Generic.List<Unit>>(form, "allUnits").Single(u => u.Name == "Wall");
            Assert.Equal("10", unit.SubUnits.Single().Cards.Single().TotalLength);
        }

        [Fact]
        public void FeetAndInchesKeepTheInchOfAThreeQuarterRemainder()
        {
            // 5.98333 ft is 5 ft 11.8 in: shown as 5 ft 11 3/4 in.
            Assert.Equal(new[] { "5", "11", "3/4" }, new[] { "feet", "inches", "fractions" }
                .Select(t => (string)ModalDriver.Call(form, "GetFeetInchesOrFractionsBasedOnType", "5.98333", false, t)));
        }

        [Fact]
        public void ADecimalBendStyleIsClearedInsteadOfFailing()
        {
            CreateStructure("Wall");
            AddUnit("Wall", "Stem", 1);
            SelectUnit("Wall", "Stem[1]");
            int row = Grid.Rows.Add("5", "C1", "4", "4", "0", "0", "0", "2", "", "3");
            ModalDriver.Call(form, "UpdateCellsThatAreReadOnly", row);
            // A is made the current cell before its value is set, as when a user edits it.
            Grid.CurrentCell = Grid.Rows[row].Cells["A"];
            Grid.Rows[row].Cells["A"].Value = "2.5";

            // The dirty-state handler is called directly; the value 2.5 in A is expected to be
            // cleared instead of raising.
            ModalDriver.Call(form, "DGVCards_CurrentCellDirtyStateChanged", Grid, EventArgs.Empty);

            Assert.Equal("", Grid.Rows[row].Cells["A"].Value);
        }

        [Fact]
        public void CompatibleReportWritesTheScheduleSheet()
        {
            CreateStructure("Culvert");
            AddUnit("Culvert", "Barrel", 2);
            SelectUnit("Culvert", "Barrel[2]");
            AddBar("5", "A1", "10", "1", "12.5");
            string file = Path.Combine(dir, "schedule.xlsx");
            using (new ModalDriver().OnFileDialog(d => file))
            {
                // A Win32Exception thrown inside the handler arrives wrapped in
                // TargetInvocationException and is let pass, so the workbook it wrote can still be
                // checked.
                try { Click("compatibleToolStripMenuItem_Click"); }
                catch (System.Reflection.TargetInvocationException e) when (e.InnerException is System.ComponentModel.Win32Exception) { }
            }
            using (XLWorkbook book = new XLWorkbook(file))
            {
                IXLWorksheet sheet = book.Worksheet("RebarData");
                // Row 1 holds the structure name and row 2 the headings, starting with MARK.
                Assert.Equal("Culvert", sheet.Cell(1, 1).GetString());
                Assert.Equal("MARK", sheet.Cell(2, 1).GetString());
                // The location line carries the unit's name and the count of 2 given to AddUnit.
                Assert.Contains(sheet.RowsUsed(), r => r.Cell(1).GetString() == "LOCATION Barrel            NO. REQUIRED = 2");
                // The B of 12.5 ft appears split into 12 and 6, since 0.5 ft is 6 in.
                Assert.Contains(sheet.RowsUsed(), r => r.Cell(2).GetString() == "A1" && r.Cell(9).GetString() == "12" && r.Cell(10).GetString() == "6");
            }
        }

        [Fact]
        public void ClosingWithChangesAsksAndCancelKeepsTheFormOpen()
        {
            CreateStructure("Pier");
            // CreateStructure leaves unsaved changes, so closing asks through SavedForm; clicking
            // Cancel on that prompt is expected to cancel the close.
            ModalDriver driver = new ModalDriver().On<SavedForm>(f => f.BeginInvoke(new Action(() => ((Button)f.CancelButton).PerformClick())));
            FormClosingEventArgs args = new FormClosingEventArgs(CloseReason.UserClosing, false);
            using (driver)
                ModalDriver.Call(form, "MainForm_FormClosing", form, args);
            Assert.True(args.Cancel);
            // Exactly one prompt form was shown.
            Assert.Single(driver.Forms);
        }

        [Fact]
        public void XlsxReportWritesTheRebarDataSheetWithRowTells()
        {
            CreateStructure("Culvert");
            AddUnit("Culvert", "Barrel", 2);
            SelectUnit("Culvert", "Barrel[2]");
            AddBar("5", "A1", "10", "1", "12.5");
            string file = Path.Combine(dir, "out.xlsx");
            using (new ModalDriver().OnFileDialog(d => file))
            {
                // The same Win32Exception allowance as in the compatible report.
                try { Click("toolStripMenuItem2_Click"); }
                catch (System.Reflection.TargetInvocationException e) when (e.InnerException is System.ComponentModel.Win32Exception) { }
            }
            using (XLWorkbook book = new XLWorkbook(file))
            {
                IXLWorksheet sheet = book.Worksheet("RebarData");
                Assert.Equal("Culvert", sheet.Cell(1, 1).GetString());
                // Column 35 tags each row's kind: unit, subunit or row.
                Assert.Equal("unit", sheet.Cell(1, 35).GetString());
                IXLRow bar = sheet.RowsUsed().First(r => r.Cell(35).GetString() == "row");
                Assert.Equal("A1", bar.Cell(2).GetString());
                // The B of 12.5 is again split into 12 and 6.
                Assert.Equal("12", bar.Cell(9).GetString());
                Assert.Equal("6", bar.Cell(10).GetString());
                Assert.Contains(sheet.RowsUsed(), r => r.Cell(1).GetString().StartsWith("LOCATION Barrel") && r.Cell(35).GetString() == "subunit");
            }
        }

        [Fact]
        public void BoxCulvertImportGroupsBarsByMarkAndReadsVariedBars()
        {
            string file = Path.Combine(dir, "box.PRN");
            // The last line starts with -1 and repeats mark 102 with 9 in the field that holds B.
            File.WriteAllLines(file, new[]
            {
                "5 101 x 10 1 0 0 12.5 0 0 0 0 0 0 0 0",
                "4 102 x 6 1 0 0 8 0 0 0 0 0 0 0 0",
                "-1 102 x 6 1 0 0 9 0 0 0 0 0 0 0 0",
            });
            ModalDriver driver = new ModalDriver().OnFileDialog(d => file);
            using (driver)
                Click("pelteLinBoxCulvertToolStripMenuItem_Click");
            // The import reports exactly one message.
            Assert.Single(driver.Messages);
            // Imported bars land in a structure named Box Culvert with a single unit, Main Box.
            Unit box = ModalDriver.Field<System.Collections.Generic.List<Unit>>(form, "allUnits").Single(u => u.Name == "Box Culvert");
            SubUnit main = Assert.Single(box.SubUnits);
            Assert.Equal("Main Box", main.Name);
            // The -1 line adds no card of its own, so marks 101 and 102 give two cards.
            Assert.Equal(new[] { "101", "102" }, main.Cards.Select(c => c.Designation));
            Card varied = main.Cards[1];
            // Mark 102 becomes a varied bar in one set: 8 from its own line as B, and 9 from the
            // -1 line as the maximum.
            Assert.Equal(1, varied.NumberOfSets);
            Assert.Equal("8", varied.BLength);
            Assert.Equal("9", varied.BMax);
        }

        [Fact]
        public void BoxCulvertImportSkipsTheContinuationRowOfAnotherBarType()
        {
            string file = Path.Combine(dir, "box.PRN");
            // The first bar has 3 in its fifth field rather than 1, and the -1 line after it
            // repeats mark 101 with 14.
            File.WriteAllLines(file, new[]
            {
                "5 101 x 10 3 0 0 12.5 0 0 0 0 0 0 0 0",
                "-1 101 x 10 3 0 0 14 0 0 0 0 0 0 0 0",
            });
            using (new ModalDriver().OnFileDialog(d => file))
                Click("pelteLinBoxCulvertToolStripMenuItem_Click");
            Unit box = ModalDriver.Field<System.Collections.Generic.List<Unit>>(form, "allUnits").Single(u => u.Name == "Box Culvert");
            Card card = box.SubUnits.Single().Cards.Single();
            // The -1 line is skipped, so B stays at 12.5 and is not marked blank.
            Assert.Equal("12.5", card.BLength);
            Assert.False(card.isBlankB);
        }

        [Fact]
        public void LegacyImportReadsUnitsCommentsAndListsUnsupportedBarTypes()
        {
            string file = Path.Combine(dir, "old.INP");
            // A U line with count 2 and name WALL, a C line with a comment, a Z line and a B line.
            File.WriteAllLines(file, new[]
            {
                "U    2 WALL",
                "CPLACE BARS EACH FACE",
                "Z",
                "B 5A1          1099",
            });
            // The empty handler leaves UnsupportedBarTypeForm open, so its list can be inspected
            // afterwards.
            ModalDriver driver = new ModalDriver().OnFileDialog(d => file).On<UnsupportedBarTypeForm>(f => { });
            using (driver)
            {
                Click("legacyRebarFilesToolStripMenuItem_Click");
                // Lets queued window messages run while the driver is still active.
                Application.DoEvents();
            }
            // Structures from a legacy file are numbered Unit 1, Unit 2 and so on, and the U
            // line's name and count become the unit WALL[2].
            Assert.Equal(new[] { "Unit 1", "  WALL[2]" }, TreeTexts());
            SelectUnit("Unit 1", "WALL[2]");
            // The C line's text, without its leading C, becomes the first grid row's designation.
            Assert.Equal("PLACE BARS EACH FACE", Grid.Rows[0].Cells["Designation"].Value);
            ListView list = Application.OpenForms.OfType<UnsupportedBarTypeForm>().Single().Controls.OfType<ListView>().Single();
            // The B line is listed as unsupported, with 99 in the third column.
            Assert.Equal("99", list.Items[0].SubItems[2].Text);
            // Closed so the form does not stay open after the test.
            Application.OpenForms.OfType<UnsupportedBarTypeForm>().Single().Close();
        }

        [Fact]
        public void LegacyImportSkipsABlankLine()
        {
            string file = Path.Combine(dir, "blank.INP");
            // The empty lines are skipped without adding units.
            File.WriteAllLines(file, new[] { "U    2 WALL", "", "Z", "" });
            using (new ModalDriver().OnFileDialog(d => file))
                Click("legacyRebarFilesToolStripMenuItem_Click");
            Assert.Equal(new[] { "Unit 1", "  WALL[2]" }, TreeTexts());
        }

        [Fact]
        public void LegacyImportNumbersTheUnitAfterAStarRowOnePastTheLast()
        {
            string file = Path.Combine(dir, "two.INP");
            // A * line ends the first structure, and the U line after it starts Unit 2.
            File.WriteAllLines(file, new[] { "U    2 WALL", "Z", "*", "U    1 DECK", "Z" });
            using (new ModalDriver().OnFileDialog(d => file))
                Click("legacyRebarFilesToolStripMenuItem_Click");
            Assert.Equal(new[] { "Unit 1", "Unit 2" }, Tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
        }
    }
}

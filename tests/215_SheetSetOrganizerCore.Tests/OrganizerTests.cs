/*
 * Tests drive the sheet-set organizer form by calling its handlers and methods through
 * ModalDriver.Call and by reading its controls through ModalDriver.Field, not by clicking. Each
 * test gets a fresh Organizer, because xUnit builds the class once per test, and Dispose releases
 * it afterwards. Open returns a driver that collects the text of each message box in Messages.
 * Dialogs and message boxes are answered by callbacks registered with On<T> or OnMessageBox before
 * the handler that shows them runs. Assertions check the grid rows and selection, the tree and
 * list, the messages, and the sheets read back from the saved sheet set. Test parallelization is
 * off for the assembly because one test sets the process-wide ACAD_PLOTTERS variable.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SheetSetOrganizerCore.Tests
{
    /// <summary>The organizer window the SheetSetOrganizerCore command opens (through acad's dispatch), driven by its
    /// own handlers; its dialogs and message boxes are answered by acad's ModalDriver.</summary>
    public class OrganizerTests : IDisposable
    {
        /// <summary>
        /// One organizer per test instance; its project root and form are what every test reads.
        /// </summary>
        private readonly Organizer organizer = new Organizer();

        public void Dispose() => organizer.Dispose();

        /// <summary>
        /// Reads a named field of a form or control, typed as T, so the tests can reach controls
        /// the form does not expose.
        /// </summary>
        private static T F<T>(object form, string name) => ModalDriver.Field<T>(form, name);

        [Fact]
        public void OpenProject_ListsSheetSetsAndComponents()
        {
            // Message boxes shown while this driver is in use collect in driver.Messages, which
            // the final assertion searches.
            using (var driver = organizer.Open())
            {
                var list = F<ListView>(organizer.Form, "listViewDSTFiles");
                // Comparing whole sequences means the fixture must list exactly one sheet set
                // file, "Roadway"; any extra item fails the check.
                Assert.Equal(new[] { "Roadway" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
                var tree = F<TreeView>(organizer.Form, "treeViewComponents");
                // The tree's first node is labelled with the project root path, and components
                // such as "Roadway Plans" are its children.
                Assert.Equal(organizer.Root, tree.Nodes[0].Text);
                Assert.Contains("Roadway Plans", tree.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text));
                Assert.Contains(driver.Messages, m => m.Contains("Successfully Loaded"));
            }
        }

        [Fact]
        public void OpenProject_WithoutMetaInfo_ReportsAnInvalidStructure()
        {
            // Deleting the _meta_info folder before Open makes the project fail the structure
            // check, so no sheet set file is listed.
            Directory.Delete(Path.Combine(organizer.Root, "_meta_info"), true);

            using (var driver = organizer.Open())
            {
                Assert.Contains(driver.Messages, m => m.StartsWith("Invalid Project Structure!"));
                Assert.Empty(F<ListView>(organizer.Form, "listViewDSTFiles").Items);
            }
        }

        [Fact]
        public void SheetSetSelection_ShowsTheSheetsOfTheCheckedSets()
        {
            using (organizer.Open())
            {
                // The fixture holds three sheets numbered 1 to 3; sorting the numbers makes the
                // check independent of grid order.
                organizer.ShowAllSheets();
                Assert.Equal(new[] { "1", "2", "3" }, organizer.Rows.Select(r => r.SheetNumber).OrderBy(n => n));

                // Handlers are called with a null sender and empty args, as no control raises them
                // here.
                ModalDriver.Call(organizer.Form, "btnDeselectAllSheetSets_Click", null, EventArgs.Empty);
                Assert.Empty(organizer.Rows);

                // With no set checked, inverting checks every set again, so all three sheets
                // return to the grid.
                ModalDriver.Call(organizer.Form, "btnInvertSheetSetSelection_Click", null, EventArgs.Empty);
                Assert.Equal(3, organizer.Rows.Count);
            }
        }

        [Fact]
        public void SheetSelection_SelectsDeselectsAndInverts()
        {
            using (organizer.Open())
            {
                organizer.ShowAllSheets();
                var label = F<Label>(organizer.Form, "lblSheetsSelectedTotal");

                // Select all picks every grid row (three), and deselect all then empties the
                // selection.
                ModalDriver.Call(organizer.Form, "btnSelectAllSheets_Click", null, EventArgs.Empty);
                Assert.Equal(3, organizer.Grid.SelectedRows.Count);
                ModalDriver.Call(organizer.Form, "btnDeselectAllSheets_Click", null, EventArgs.Empty);
                Assert.Empty(organizer.Grid.SelectedRows);
                // Only sheet 1 is selected, so inverting leaves sheets 2 and 3 selected, and the
                // label counts them: "Sheets Selected: 2".
                organizer.Select("1");
                ModalDriver.Call(organizer.Form, "btnInvertSheetSelection_Click", null, EventArgs.Empty);
                // Grid rows are bound to ECSO_SheetData items, so the sheet number is read through
                // DataBoundItem.
                Assert.Equal(new[] { "2", "3" }, organizer.Grid.SelectedRows.Cast<DataGridViewRow>()
                    .Select(r => ((PELTELIN.CADD.Civil3D.Core.ECSO_SheetData)r.DataBoundItem).SheetNumber).OrderBy(n => n));
                Assert.Equal("Sheets Selected: 2", label.Text);
            }
        }

        [Fact]
        public void EditSelectedCells_SetsTheColumnOnEverySelectedSheet()
        {
            using (var driver = organizer.Open())
            {
                organizer.ShowAllSheets();
                organizer.Select("1", "2");
                // The edit form is modal, so its callback must be registered first: it types the
                // value and presses Apply inside the form's own handler.
                driver.On<CellEditForm>(f =>
                {
                    F<TextBox>(f, "txtValue").Text = "SHEET DESIGNER";
                    ModalDriver.Call(f, "btnApply_Click", null, EventArgs.Empty);
                });

                // EditSelectedCells takes the column's header text; only the selected sheets 1 and
                // 2 take the value, and sheet 3 keeps its own.
                ModalDriver.Call(organizer.Form, "EditSelectedCells", "Designed By");

                var designers = organizer.Rows.OrderBy(r => r.SheetNumber).Select(r => r.DesignedBy).ToList();
                Assert.Equal(new[] { "SHEET DESIGNER", "SHEET DESIGNER" }, designers.Take(2));
                Assert.NotEqual("SHEET DESIGNER", designers[2]);
            }
        }

        [Fact]
        public void RenumberAndSave_WritesTheNewNumbersToTheSheetSet()
        {
            using (var driver = organizer.Open())
            {
                // Every message box is answered Yes, which confirms the save prompt.
                driver.OnMessageBox(text => DialogResult.Yes);
                organizer.ShowAllSheets();
                organizer.Select("1", "2");
                // Starting at 10, the two selected Roadway Plans sheets become 10 and 11, and each
                // sheet name is rebuilt as number plus title ("10 KEY SHEET"); Lighting Plans
                // sheet 3 keeps its number.
                driver.On<ReNumberSheetsForm>(f =>
                {
                    F<NumericUpDown>(f, "numericUpDownStarting").Value = 10;
                    ModalDriver.Call(f, "btnReNumber_Click", null, EventArgs.Empty);
                });

                ModalDriver.Call(organizer.Form, "reNumberSheetsToolStripMenuItem_Click", null, EventArgs.Empty);
                // Renumbering leaves unsaved changes, which enables Save; a successful save
                // disables it again.
                Assert.True(organizer.Form.btnSaveChanges.Enabled);
                ModalDriver.Call(organizer.Form, "btnSaveChanges_Click", null, EventArgs.Empty);

                Assert.True(driver.Messages.Any(m => m.StartsWith("Changes Successfully")), string.Join(" | ", driver.Messages));
                // SavedSheets reads the sheet set back from disk as (component, number, name,
                // title) tuples, so this checks what was written, not the grid.
                Assert.Equal(new[] { ("Roadway Plans", "10", "10 KEY SHEET", "KEY SHEET"), ("Roadway Plans", "11", "11 TYPICAL SECTION", "TYPICAL SECTION"), ("Lighting Plans", "3", "3 LIGHTING PLAN", "LIGHTING PLAN") },
                    organizer.SavedSheets());
                Assert.False(organizer.Form.btnSaveChanges.Enabled);
            }
        }

        [Fact]
        public void Renumber_SheetsOfDifferentComponents_IsRefused()
        {
            using (var driver = organizer.Open())
            {
                organizer.ShowAllSheets();
                // Sheets 2 and 3 lie in different components (Roadway Plans and Lighting Plans),
                // so renumbering is refused with a message and the numbers stay 1, 2 and 3.
                organizer.Select("2", "3");

                ModalDriver.Call(organizer.Form, "reNumberSheetsToolStripMenuItem_Click", null, EventArgs.Empty);

                Assert.Contains(driver.Messages, m => m.StartsWith("Sheets selected for Re-Numbering Must be contained"));
                Assert.Equal(new[] { "1", "2", "3" }, organizer.Rows.Select(r => r.SheetNumber).OrderBy(n => n));
            }
        }

        [Fact]
        public void CreateProjectPdf_PlotsEverySheetAndMergesThem()
        {
            // A plotter configuration from the test output folder is copied under the project
            // root, and ACAD_PLOTTERS points there while the sheets plot; the finally block clears
            // the variable so that later tests do not inherit it.
            string plotters = Path.Combine(organizer.Root, "plotters");
            Directory.CreateDirectory(plotters);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plotters", "FDOTPDF.pc3"), Path.Combine(plotters, "FDOTPDF.pc3"));
            Environment.SetEnvironmentVariable("ACAD_PLOTTERS", plotters);
            try
            {
                using (var driver = organizer.Open())
                {
                    ModalDriver.Call(organizer.Form, "btnCreateProjectPdf_Click", null, EventArgs.Empty);

                    Assert.True(driver.Messages.Any(m => m.StartsWith("Project.pdf Successfully Created!")), string.Join(" | ", driver.Messages));
                    var reader = new iTextSharp.text.pdf.PdfReader(Path.Combine(organizer.Root, "Project.pdf"));
                    // Three sheets are plotted into a merged PDF of three pages; the reader is
                    // closed so that the file is released.
                    Assert.Equal(3, reader.NumberOfPages);
                    reader.Close();
                    // The sheet plots are merged, then deleted.
                    Assert.Empty(Directory.GetFiles(organizer.Root, "PLANRD*.pdf"));
                }
            }
            finally { Environment.SetEnvironmentVariable("ACAD_PLOTTERS", null); }
        }

        /// <summary>
        /// Reads the numbers in MasterSheetDataList order without sorting, because the move tests
        /// check the real order.
        /// </summary>
        private string[] Order() => organizer.Form.MasterSheetDataList.Select(r => r.SheetNumber).ToArray();

        [Fact]
        public void MoveUp_MovesASheetWithinItsComponentOnly()
        {
            using (var driver = organizer.Open())
            {
                organizer.ShowAllSheets();
                Assert.Equal(new[] { "1", "2", "3" }, Order());

                organizer.Select("2");
                // Sheet 2's previous sheet, sheet 1, is in the same component, so the two swap: 2,
                // 1, 3.
                ModalDriver.Call(organizer.Form, "moveUpToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.Equal(new[] { "2", "1", "3" }, Order());

                organizer.Select("3");
                // Sheet 3's previous sheet is in another component, so the move is refused with a
                // warning and the order is unchanged.
                ModalDriver.Call(organizer.Form, "moveUpToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.Contains(driver.Messages, m => m.StartsWith("Warning: Previous Sheet's Component does Not match"));
                Assert.Equal(new[] { "2", "1", "3" }, Order());
            }
        }

        [Fact]
        public void InsertCutSheets_Twice_InsertsTheCutSheetsOnce()
        {
            using (organizer.Open())
            {
                organizer.ShowAllSheets();
                organizer.Select("2");
                // Sheet 2 is cut and then inserted at sheet 1 twice; the second insert adds
                // nothing, so three distinct sheets remain.
                ModalDriver.Call(organizer.Form, "cutSheetsToolStripMenuItem_Click", null, EventArgs.Empty);
                organizer.Select("1");
                ModalDriver.Call(organizer.Form, "insertCutSheetsToolStripMenuItem_Click", null, EventArgs.Empty);
                organizer.Select("1");
                ModalDriver.Call(organizer.Form, "insertCutSheetsToolStripMenuItem_Click", null, EventArgs.Empty);

                Assert.Equal(new[] { "1", "2", "3" }, organizer.Rows.Select(r => r.SheetNumber).OrderBy(n => n));
            }
        }

        [Fact]
        public void PlotData_TwoSheetSetsSharingADrawing_EachGetTheDrawing()
        {
            using (organizer.Open())
            {
                var first = organizer.Form.MasterSheetDataList.First();
                // A sheet with the same drawing and layout but a different sheet set file path, so
                // that two sets share one drawing.
                var other = new PELTELIN.CADD.Civil3D.Core.ECSO_SheetData
                {
                    DstFilePath = first.DstFilePath + ".OTHER", DwgFilePath = first.DwgFilePath, SheetLayoutName = first.SheetLayoutName,
                };

                // The two sheets come back as two sheet-set entries, and each set holds exactly
                // one drawing entry for the shared file.
                var plotData = (PELTELIN.CADD.Civil3D.Core.ECSO_PlotData)ModalDriver.Call(organizer.Form, "ConvertToPlotData",
                    new System.Collections.Generic.List<PELTELIN.CADD.Civil3D.Core.ECSO_SheetData> { first, other });

                Assert.Equal(2, plotData.PlotSheetSetFileDataList.Count);
                Assert.All(plotData.PlotSheetSetFileDataList, set => Assert.Equal(first.DwgFilePath, Assert.Single(set.PlotDrawingFileDataList).DrawingFilePath));
            }
        }

        [Fact]
        public void Exit_WithUnsavedChanges_AsksAndLeavesTheSheetSetWhenDeclined()
        {
            using (var driver = organizer.Open())
            {
                organizer.ShowAllSheets();
                organizer.Select("1", "2");
                driver.On<ReNumberSheetsForm>(f =>
                {
                    F<NumericUpDown>(f, "numericUpDownStarting").Value = 10;
                    ModalDriver.Call(f, "btnReNumber_Click", null, EventArgs.Empty);
                });
                // Renumbering leaves unsaved changes; the No answer registered next applies to the
                // exit prompt.
                ModalDriver.Call(organizer.Form, "reNumberSheetsToolStripMenuItem_Click", null, EventArgs.Empty);
                driver.OnMessageBox(text => DialogResult.No);

                // Exit warns about the unsaved changes and hides the form; declining the save
                // leaves sheets 1, 2 and 3 on disk.
                ModalDriver.Call(organizer.Form, "btnExit_Click", null, EventArgs.Empty);

                Assert.Contains(driver.Messages, m => m.StartsWith("Warning: Unsaved Changes Found!"));
                Assert.False(organizer.Form.Visible);
                Assert.Equal(new[] { "1", "2", "3" }, organizer.SavedSheets().Select(s => s.number));
            }
        }

        [Fact]
        public void ColumnChooser_ShowsAndHidesGridColumns()
        {
            using (organizer.Open())
            {
                organizer.ShowAllSheets();
                // The column selector is loaded by its type name from the assembly that holds
                // MainMenu and built over the grid, so its handlers can be called directly.
                Type selectorType = typeof(MainMenu).Assembly.GetType("SheetSetOrganizer.DataGridViewColumnSelector");
                object selector = Activator.CreateInstance(selectorType, organizer.Grid);
                // A click on the grid's top-left header cell opens the chooser (the selector's handler of the grid's
                // CellMouseClick, called as the grid calls it: this Mono's grid can't raise it for that cell).
                ModalDriver.Call(selector, "mDataGridView_CellMouseClick", organizer.Grid, new DataGridViewCellMouseEventArgs(-1, -1, 1, 1, new MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)));
                var menu = F<UserControlMenu>(selector, "pUserControl1");
                int sheetTitle = organizer.Grid.Columns["SheetTitle"].Index;
                Assert.True(organizer.Grid.Columns[sheetTitle].Visible);

                // One row a column, 18 pixels high: a click on the SheetTitle row unchecks it.
                ModalDriver.Call(menu, "UserControlMenu_MouseDown", menu, new MouseEventArgs(MouseButtons.Left, 1, 10, sheetTitle * 18 + 5, 0));
                Assert.False(organizer.Grid.Columns[sheetTitle].Visible);

                // "Select All" (the first command, below the columns and a separator line) shows every column.
                int selectAll = (organizer.Grid.Columns.Count + 1) * 18 + 5;
                ModalDriver.Call(menu, "UserControlMenu_MouseDown", menu, new MouseEventArgs(MouseButtons.Left, 1, 10, selectAll, 0));
                Assert.True(organizer.Grid.Columns.Cast<DataGridViewColumn>().All(c => c.Visible));
            }
        }

        [Fact]
        public void Save_WithDuplicateSheetNamesInAComponent_IsRefused()
        {
            using (var driver = organizer.Open())
            {
                driver.OnMessageBox(text => DialogResult.Yes);
                organizer.ShowAllSheets();
                // Sheet 2 takes sheet 1's name inside Roadway Plans and is flagged for saving, so
                // the save finds a duplicate and refuses it; the saved names stay unchanged.
                var first = organizer.Form.MasterSheetDataList.First(r => r.SheetNumber == "1");
                var second = organizer.Form.MasterSheetDataList.First(r => r.SheetNumber == "2");
                second.SheetName = first.SheetName;
                second.NeedsSaving = true;

                ModalDriver.Call(organizer.Form, "btnSaveChanges_Click", null, EventArgs.Empty);

                Assert.Contains(driver.Messages, m => m.StartsWith("Unable to Save Changes"));
                Assert.Equal(new[] { "1 KEY SHEET", "2 TYPICAL SECTION", "3 LIGHTING PLAN" }, organizer.SavedSheets().Select(s => s.name));
            }
        }
    }
}

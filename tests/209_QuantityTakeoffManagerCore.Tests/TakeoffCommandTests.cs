/*
 * Runs the QuantityTakeoffManagerCore command through scripted sessions and checks the grid filled
 * by the takeoff window's Compute. The tests cover filtering by alignment, formula-parameter
 * overrides, a decimal-comma culture, block inserts and hidden entities, a pay item absent from
 * the catalog, a missing catalog, and the alignment list after another drawing becomes active.
 * Start builds the NETLOAD/OPEN/command script and returns the newest takeoff window. Compute sets
 * the alignment and the catalog, invokes the Compute handler, and flattens the grid into strings.
 * Parallel test runs are turned off for the assembly, since these tests share the static
 * LogFilePath and ErrorsFound as well as Application.OpenForms.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.Geometry;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace QuantityTakeoffManagerCore.Tests
{
    /// <summary>The QuantityTakeoffManagerCore command typed into acad.exe's dispatch, and its window's Compute.</summary>
    public class TakeoffCommandTests : IDisposable
    {
        /// <summary>
        /// A fresh temp folder with its own catalog for each test; each test saves the drawing it
        /// needs.
        /// </summary>
        private readonly TakeoffDrawing data = new TakeoffDrawing();
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuantityTakeoffManagerCore.dll");

        /// <summary>
        /// Resets the static log path and error flag so no earlier test's state is seen.
        /// </summary>
        public TakeoffCommandTests()
        {
            QuantityTakeoffManager.LogFilePath = Path.Combine(data.Dir, "log", "TakeoffManagerLogFile.txt");
            QuantityTakeoffManager.ErrorsFound = false;
        }

        public void Dispose()
        {
            // Only takeoff windows are closed here; other forms are left to the tests.
            foreach (var f in Application.OpenForms.OfType<QuantityTakeoffManagerForm>().ToList()) f.Close();
            data.Dispose();
        }

        /// <summary>
        /// Extra script lines run after the command, for example "NEW" to make another drawing
        /// active.
        /// </summary>
        private QuantityTakeoffManagerForm Start(params string[] more)
        {
            var lines = new[] { "NETLOAD " + Plugin, "OPEN " + data.Drawing, "QuantityTakeoffManagerCore" }.Concat(more);
            var session = new AcadSession(new StringReader(string.Join("\n", lines)), new StringWriter());
            session.Run();
            Assert.Null(session.LastError);
            // Last picks the window this run opened if earlier ones are still open.
            return Application.OpenForms.OfType<QuantityTakeoffManagerForm>().Last();
        }

        private static T F<T>(object o, string name) => ModalDriver.Field<T>(o, name);

        /// <summary>
        /// Each grid row comes back as strings; Convert.ToString turns null cells into "". From the
        /// asserts, the columns are: 1 alignment, 2 pay item, 3 description, 4 quantity, 5 unit, 6
        /// begin station, 7 end station.
        /// </summary>
        private static string[][] Compute(QuantityTakeoffManagerForm form, string alignment, string catalog)
        {
            F<ComboBox>(form, "comboBoxAlignments").SelectedItem = alignment;
            F<TextBox>(form, "textBoxPayItemFile").Text = catalog;
            ModalDriver.Call(form, "buttonCompute_Click", form, EventArgs.Empty);
            return F<DataGridView>(form, "dataGridViewQuantities").Rows.Cast<DataGridViewRow>()
                .Select(r => r.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.Value)).ToArray()).ToArray();
        }

        [Fact]
        public void Command_OpensTheWindow_AndComputeTakesOffTheElementsOnTheChosenAlignment()
        {
            // Sod on CL from x 100 to 220, and curb on SR; only the CL element should be taken
            // off.
            data.Save(
                TakeoffDrawing.Tagged(new Point3d(100, 10, 0), new Point3d(220, 10, 0), "CL", new[] { TakeoffDrawing.Sod }),
                TakeoffDrawing.Tagged(new Point3d(0, 510, 0), new Point3d(50, 510, 0), "SR", new[] { TakeoffDrawing.Curb }));
            string[][] rows;
            using (new ModalDriver())
            {
                var form = Start();
                // The list starts with "All", followed by the drawing's alignments.
                Assert.Equal(new object[] { "All", "CL", "SR" }, F<ComboBox>(form, "comboBoxAlignments").Items.Cast<object>().ToArray());
                rows = Compute(form, "CL", data.Catalog);
            }
            var row = Assert.Single(rows);
            // 120 ft times catalog QF 2 = 240 SY, and stations 1+00.00 to 2+20.00, because CL has
            // station 0 at x 0 along +x.
            Assert.Equal(new[] { "CL", TakeoffDrawing.Sod, "PERFORMANCE TURF, SOD", "240", "SY", "1+00.00", "2+20.00" }, row.Skip(1).ToArray());
        }

        [Fact]
        public void All_KeepsEveryElement_AndFormulaOverridesReplaceTheCatalogFactor()
        {
            // The sod carries a QF override of 1.5 for its own pay item, so 120 x 1.5 = 180
            // replaces 120 x 2 = 240; the curb keeps QF 1, so 50 x 1 = 50.
            data.Save(
                TakeoffDrawing.Tagged(new Point3d(100, 10, 0), new Point3d(220, 10, 0), "CL", new[] { TakeoffDrawing.Sod }, TakeoffDrawing.Sod, "QF", 1.5),
                TakeoffDrawing.Tagged(new Point3d(0, 510, 0), new Point3d(50, 510, 0), "SR", new[] { TakeoffDrawing.Curb }));
            string[][] rows;
            using (new ModalDriver())
                rows = Compute(Start(), "All", data.Catalog);
            // Sorting by string length descending gives a fixed order ("180" before "50") whatever
            // order the grid rows come in.
            Assert.Equal(new[] { "180", "50" }, rows.Select(r => r[4]).OrderByDescending(q => q.Length).ToArray());
        }

        [Fact]
        public void ADecimalCommaCulture_ComputesTheSameQuantities()
        {
            // A length with a fraction (120.5 x catalog QF 2) and a fractional QF override (50 x 1.5).
            data.Save(
                TakeoffDrawing.Tagged(new Point3d(100, 10, 0), new Point3d(220.5, 10, 0), "CL", new[] { TakeoffDrawing.Sod }),
                TakeoffDrawing.Tagged(new Point3d(0, 510, 0), new Point3d(50, 510, 0), "SR", new[] { TakeoffDrawing.Curb }, TakeoffDrawing.Curb, "QF", 1.5));
            // The thread culture is saved and restored in finally so later tests run in the
            // original culture.
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            string[][] rows;
            try
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                using (new ModalDriver())
                    rows = Compute(Start(), "All", data.Catalog);
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
            // 120.5 x 2 = 241 and 50 x 1.5 = 75, the same as under an invariant culture.
            Assert.Equal(new[] { "241", "75" }, rows.Select(r => r[4]).OrderByDescending(q => q.Length).ToArray());
        }

        [Fact]
        public void TaggedEntitiesInABlock_AreTakenOffAtTheInsert_AndHiddenOnesAreNot()
        {
            // A curb on CL at x 0 to 40 in model space, marked invisible, so it must not be taken
            // off.
            var hidden = TakeoffDrawing.Tagged(new Point3d(0, 10, 0), new Point3d(40, 10, 0), "CL", new[] { TakeoffDrawing.Curb });
            hidden.Visible = false;
            // The block's sod line at x 0 to 100 is inserted at (200, 0), which gives stations
            // 2+00.00 to 3+00.00 and a quantity of 100 x 2 = 200.
            data.SaveWithBlock(new[] { TakeoffDrawing.Tagged(new Point3d(0, 10, 0), new Point3d(100, 10, 0), "CL", new[] { TakeoffDrawing.Sod }) }, hidden);
            string[][] rows;
            using (new ModalDriver())
                rows = Compute(Start(), "CL", data.Catalog);
            var row = Assert.Single(rows);
            Assert.Equal(new[] { TakeoffDrawing.Sod, "200", "2+00.00", "3+00.00" }, new[] { row[2], row[4], row[6], row[7] });
        }

        [Fact]
        public void APayItemMissingFromTheCatalog_IsReportedAndLeftOut()
        {
            // Unknown comes first, so it is the PayItem= value in the ZalroRa record, and both IDs
            // are listed in the pay-item record.
            data.Save(TakeoffDrawing.Tagged(new Point3d(100, 10, 0), new Point3d(220, 10, 0), "CL", new[] { TakeoffDrawing.Unknown, TakeoffDrawing.Sod }));
            QuantityTakeoffManagerForm form;
            string[][] rows;
            using (new ModalDriver())
            {
                form = Start();
                rows = Compute(form, "CL", data.Catalog);
            }
            Assert.Equal(new[] { TakeoffDrawing.Sod }, rows.Select(r => r[2]).ToArray());
            // Exactly one message line is expected: the missing ID, named with the catalog's file
            // name.
            var message = Assert.Single(F<ListBox>(form, "listBoxMessages").Items.Cast<string>());
            Assert.Contains("\"" + TakeoffDrawing.Unknown + "\" Not Found in AECMERGE.xml", message);
        }

        [Fact]
        public void AMissingCatalog_ShowsTheError_LogsIt_AndTakesNothingOff()
        {
            data.Save(TakeoffDrawing.Tagged(new Point3d(100, 10, 0), new Point3d(220, 10, 0), "CL", new[] { TakeoffDrawing.Sod }));
            string[][] rows;
            using (var driver = new ModalDriver())
            {
                // A catalog path that does not exist in the test folder.
                rows = Compute(Start(), "CL", Path.Combine(data.Dir, "none.xml"));
                Assert.Contains(driver.Messages, m => m.StartsWith("Unable to load Pay Item data!"));
            }
            Assert.Empty(rows);
            // Beyond the message box, the failure sets the static flag and is written to the log
            // file.
            Assert.True(QuantityTakeoffManager.ErrorsFound);
            Assert.Contains("Unable to Load Pay Item XML File, Aborting Quantity Calculation", File.ReadAllText(QuantityTakeoffManager.LogFilePath));
        }

        [Fact]
        public void ActivatingAnotherDrawing_RefreshesTheAlignmentList()
        {
            // An empty drawing save leaves only alignments CL and SR; the script's "NEW" then
            // activates a new drawing, whose list has only "All".
            data.Save();
            QuantityTakeoffManagerForm form;
            using (new ModalDriver())
                form = Start("NEW");
            Assert.Equal(new object[] { "All" }, F<ComboBox>(form, "comboBoxAlignments").Items.Cast<object>().ToArray());
        }
    }
}

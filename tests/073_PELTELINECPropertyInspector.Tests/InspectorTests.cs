/*
 * Each test makes a fresh design file with two lines, loads the inspector add-in, then types
 * key-ins and captures every property form the add-in opens. Inspect registers a handler for
 * FormECProperties that queues a read of the grid rows and count label, then clicks Close so the
 * form returns and the key-in run can finish. The constructor resets the host and loads the add-in
 * for every test, and Dispose resets again before removing the temporary folder. Export calls the
 * form's private export handler directly and checks the first line it wrote.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTELIN.ECPropertyInspector.Tests
{
    /// <summary>The inspector's key-ins typed into ustation.exe's dispatch on a design file made for each test; the
    /// property form they open is read and closed by the test.</summary>
    public class InspectorTests : IDisposable
    {
        /// <summary>
        /// A unique folder per test instance, so one test's design file and export never collide
        /// with another's, and the whole folder can be removed in Dispose.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "ecinspect-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PELTELIN.ECPropertyInspector.dll");

        public InspectorTests()
        {
            Directory.CreateDirectory(dir);
            // Reset runs first, so the new file, the two lines and the add-in load all start from
            // the host's reset state; the add-in is loaded last, once both lines exist.
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "inspect.dgn") + "\"", "place line 0,0 10,0", "place line 0,5 10,5",
                "mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>Runs the key-ins; returns the grid rows ("property|value|type") and count label of each form shown.</summary>
        private static (string[] rows, string count)[] Inspect(params string[] keyins)
        {
            // One entry per form, in the order the forms were shown; an empty result means no form
            // opened.
            var shown = new System.Collections.Generic.List<(string[], string)>();
            // The handler does not read the form at once but queues the work with BeginInvoke, so
            // it runs on the form's message loop; clicking Close then ends the form and lets Run
            // return.
            using (ModalDriver driver = new ModalDriver().On<FormECProperties>(f => f.BeginInvoke(new Action(() =>
            {
                shown.Add((Rows(f), ModalDriver.Field<Label>(f, "labelPropertyCount").Text));
                ModalDriver.Field<Button>(f, "buttonClose").PerformClick();
            }))))
            {
                string output = Ustation.Ustation.Run(keyins);
                // A failed key-in would otherwise show up only as a missing form, so the output is
                // checked before the forms are looked at.
                Assert.DoesNotContain("Key-in failed", output);
                // Forms the driver recorded are disposed before returning, so none outlive the
                // test.
                foreach (Form form in driver.Forms) form.Dispose();
                return shown.ToArray();
            }
        }

        private static string[] Rows(FormECProperties form)
        {
            // The grid's trailing new-row placeholder is left out; each remaining row's cell
            // values are joined with '|', and a null value becomes an empty segment, e.g. Material
            // with no value gives "Material||string".
            return ModalDriver.Field<DataGridView>(form, "dataGridViewECProperties").Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow)
                .Select(r => string.Join("|", r.Cells.Cast<DataGridViewCell>().Select(c => c.Value))).ToArray();
        }

        /// <summary>Attaches a "Pipe" item type (Size 18, Material without a default) to the second line.</summary>
        private static void AttachPipe()
        {
            // The library is written to the active file before the item type is applied, so the
            // type exists in the file when the line takes it.
            ItemTypeLibrary library = ItemTypeLibrary.Create("Drainage", Session.Instance.GetActiveDgnFile());
            ItemType pipe = library.AddItemType("Pipe");
            pipe.AddProperty("Size").DefaultValue = "18";
            pipe.AddProperty("Material");
            library.Write();
            // Skip(1).First() takes the second element the model returns, the line the test later
            // picks at 5,5.
            Element line = Session.Instance.GetActiveDgnModel().GetElements().Skip(1).First();
            new CustomItemHost(line, false).ApplyCustomItem(pipe);
        }

        [Fact]
        public void InspectElement_PickedElementsItemTypeValuesFillTheForm()
        {
            AttachPipe();

            // The first point picks the line at y=0, the second the line at y=5; reset ends the
            // command.
            var shown = Inspect("ECPropertyInspector InspectElement", "point absolute 5,0", "point absolute 5,5", "reset");

            // The first line holds no item type: no form; the second shows its values (an unset one written empty).
            var form = Assert.Single(shown);
            Assert.Equal(new[] { "Size|18|string", "Material||string" }, form.rows);
            // The count label matches the two rows read from the grid.
            Assert.Equal("Property Count: 2", form.count);
        }

        [Fact]
        public void InspectModel_ListsTheActiveModelsProperties()
        {
            var form = Assert.Single(Inspect("ECPropertyInspector InspectModel"));

            Assert.Contains("Name|Default|string", form.rows);
            // The label must agree with however many rows the model exposes, so the expected count
            // is taken from the rows read rather than fixed.
            Assert.Equal("Property Count: " + form.rows.Length, form.count);
        }

        [Fact]
        public void InspectFile_ListsTheActiveFilesProperties()
        {
            // The file property is set before the inspector opens, so the form reads the value
            // just written.
            var form = Assert.Single(Inspect("file property Author Tester", "ECPropertyInspector InspectFile"));

            Assert.Contains("Author|Tester|string", form.rows);
        }

        [Fact]
        public void Export_WritesEachRowAsCommaJoinedCells()
        {
            string csv = Path.Combine(dir, "props.csv");
            // The handler stores any exception instead of throwing, so the form is still closed
            // and the assertions below run.
            Exception error = null;
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => csv).On<FormECProperties>(f => f.BeginInvoke(new Action(() =>
            {
                // Opening the written file needs a desktop opener the machine lacks: the file is written first.
                error = Record.Exception(() => ModalDriver.Call(f, "buttonExport_Click", f, EventArgs.Empty));
                f.Close();
            }))))
            {
                Ustation.Ustation.Run("file property Author Tester", "ECPropertyInspector InspectFile");
                foreach (Form form in driver.Forms) form.Dispose();
            }

            // Passes when the export did not throw, or failed only on starting the opener with a
            // Win32Exception, directly or as the inner exception; otherwise the message shows the
            // error.
            Assert.True(error == null || error is Win32Exception || error.InnerException is Win32Exception, error?.ToString());
            // The Author row is written with a comma after every cell, so the line ends in a
            // trailing comma.
            Assert.Equal("Author,Tester,string,", File.ReadLines(csv).First());
        }
    }
}

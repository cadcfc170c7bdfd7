/*
 * Drives the StandardsLevelUI add-in's levelUpdate key-in inside the Ustation host. Each test
 * starts a fresh design with three levels and loads the add-in. It then opens the updater form and
 * presses its Browse, mode and Run buttons through private fields. Run returns the result list as
 * sorted "type|name|number" rows. LevelNames and LevelCodeOf read the design back, so report mode
 * can be checked to change nothing and edit mode to change the levels. The host, the active design
 * and Application.OpenForms are process-wide, so tests run one at a time and Dispose closes every
 * updater form and resets the host.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using ClosedXML.Excel;
using StandardsLevelUI;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace StandardsLevelUI.Tests
{
    /// <summary>The levelUpdate key-in typed into ustation.exe's dispatch; the updater window it shows is driven through its handlers.</summary>
    public class LevelUpdateTests : IDisposable
    {
        /// <summary>
        /// A fresh folder for each test instance, so the design file, the configuration folder and
        /// saved reports of different tests never meet; Dispose deletes it recursively.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "levelupdate-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StandardsLevelUI.dll");
        /// <summary>
        /// Both files are expected beside the test assembly; Lookup is the standards file every Run
        /// browses to.
        /// </summary>
        private static string Lookup => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StandardsLookup.xml");

        public LevelUpdateTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            // CURB, OLD and _CIVIL_CONSTRUCTION exist before the lookup is applied, so it has
            // levels to edit, delete and keep; the add-in is loaded last, after the configuration
            // variable points at the test folder.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "levels.dgn") + "\"",
                "level create CURB", "level create OLD", "level create _CIVIL_CONSTRUCTION",
                "define _USTN_CUSTOM_CONFIGURATION " + dir + "/",
                "mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            // ToList copies the open forms first, because closing a form removes it from
            // Application.OpenForms while it is being walked; without this cleanup a later test's
            // Single() would find two updaters.
            foreach (LevelUpdateForm open in Application.OpenForms.OfType<LevelUpdateForm>().ToList())
            {
                open.Close();
                open.Dispose();
            }
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>Types the key-in; Browse picks the lookup file; Run in the chosen mode; returns the list's rows.</summary>
        private static (LevelUpdateForm form, string[] rows) Run(bool edit)
        {
            // The output is checked for the host's failure text, so a key-in that did not reach
            // the add-in fails here rather than at Single().
            string output = Ustation.Ustation.Run("StandardsLevelUI levelUpdate");
            Assert.DoesNotContain("Key-in failed", output);
            LevelUpdateForm form = Application.OpenForms.OfType<LevelUpdateForm>().Single();
            // The driver answers the file dialog that Browse opens with the lookup path, and it is
            // disposed right after the click, so it covers only that dialog.
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => Lookup))
                ModalDriver.Field<Button>(form, "buttonFolder").PerformClick();
            Assert.Equal(Lookup, ModalDriver.Field<TextBox>(form, "textBoxSelectedFolder").Text);
            ModalDriver.Field<RadioButton>(form, edit ? "radioButtonEdit" : "radioButtonReport").Checked = true;
            ModalDriver.Field<Button>(form, "buttonRun").PerformClick();
            ListView list = ModalDriver.Field<ListView>(form, "listView");
            // Each row joins the first three sub-items with "|", and rows are sorted ordinally, so
            // expected arrays must follow ordinal order: "Add" before "Edit" before "To Be
            // Deleted" before "XML Error".
            return (form, list.Items.Cast<ListViewItem>().Select(i => string.Join("|", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Take(3).Select(s => s.Text))).OrderBy(r => r, StringComparer.Ordinal).ToArray());
        }

        /// <summary>
        /// Ordinal order puts uppercase names before names starting with "_", so
        /// "_CIVIL_CONSTRUCTION" sorts last.
        /// </summary>
        private static string[] LevelNames() => HostRuntime.ActiveDesign.Levels.Select(l => l.Name).OrderBy(n => n, StringComparer.Ordinal).ToArray();

        [Fact]
        public void LevelUpdate_WhileTheCapabilityBlocksLevels_OnlyTellsWhy()
        {
            // Removing the create capability is enough to refuse the key-in even though deletion
            // is allowed; the driver collects the single message and no updater is left open.
            Ustation.Ustation.Run("define _USTN_CAPABILITY -CAPABILITY_LEVELS_CREATE;+CAPABILITY_ALLOW_LEVELS_DELETE");
            using (ModalDriver driver = new ModalDriver())
            {
                Ustation.Ustation.Run("StandardsLevelUI levelUpdate");
                Assert.Equal(new[] { "Variable _USTN_CAPABILITY is set to not allow:\r\nthe creation of levels\r\nComment out these lines in the PELTELIN.cfg file" }, driver.Messages);
            }
            Assert.Empty(Application.OpenForms.OfType<LevelUpdateForm>());
        }

        [Fact]
        public void LevelUpdate_WhileTheCapabilityAllowsLevelDeletion_OpensTheUpdater()
        {
            // Only deletion is named and nothing is removed, so no message appears and exactly one
            // updater opens.
            Ustation.Ustation.Run("define _USTN_CAPABILITY +CAPABILITY_ALLOW_LEVELS_DELETE");
            using (ModalDriver driver = new ModalDriver())
            {
                Ustation.Ustation.Run("StandardsLevelUI levelUpdate");
                Assert.Empty(driver.Messages);
            }
            Assert.Single(Application.OpenForms.OfType<LevelUpdateForm>());
        }

        [Fact]
        public void Run_InReportMode_ListsAddsEditsDeletesAndXmlErrors_ChangesNothing()
        {
            string[] before = LevelNames();
            string[] rows = Run(false).rows;

            // The Edit row's number column shows the new code, then the level's current code, read
            // from the design before any change.
            Assert.Equal(new[]
            {
                "Add|ROAD|101",
                "Edit|CURB|102>>Replaces>>" + LevelCodeOf("CURB"),
                "To Be Deleted|OLD|",
                "XML Error: Line Color Not Found|BADCOLOR|",
                "XML Error: Line Style not found|BADSTYLE|",
            }, rows);
            // Report mode must leave the level list exactly as it was before Run.
            Assert.Equal(before, LevelNames());
        }

        [Fact]
        public void Run_InEditMode_AddsEditsAndDeletesLevels()
        {
            Run(true);

            // OLD is gone and ROAD is new, while _CIVIL_CONSTRUCTION survives although no report
            // row named it.
            Assert.Equal(new[] { "CURB", "Default", "ROAD", "_CIVIL_CONSTRUCTION" }, LevelNames());
            LevelDefinition road = LevelDefinition.Of(HostRuntime.ActiveDesign.FindLevel("ROAD"));
            // Values are boxed into object arrays, so their types must match too: code and line
            // style compare as int, color and weight as uint (3u, 2u).
            Assert.Equal(new object[] { 101, 3u, 0, 2u, "Road edge", true }, new object[] { road.Code, road.Color, road.LineStyle, road.Weight, road.Description, road.Plot });
            LevelDefinition curb = LevelDefinition.Of(HostRuntime.ActiveDesign.FindLevel("CURB"));
            Assert.Equal(new object[] { 102, 5u, 2, 1u, "Curb" }, new object[] { curb.Code, curb.Color, curb.LineStyle, curb.Weight, curb.Description });
        }

        [Fact]
        public void Run_AddWhoseNumberIsTaken_IsReportedNotMade()
        {
            Ustation.Ustation.Run("level create TAKEN");
            // Giving another level code 101 makes ROAD's wanted number clash, so the Add row gains
            // the "Number Already Used" suffix.
            LevelDefinition.Of(HostRuntime.ActiveDesign.FindLevel("TAKEN")).Code = 101;

            string[] rows = Run(false).rows;

            Assert.Contains("Add: Number Already Used|ROAD|101", rows);
            Assert.Null(HostRuntime.ActiveDesign.FindLevel("ROAD"));
        }

        [Fact]
        public void Run_EditWhoseNumberIsTaken_IsReportedNotMade()
        {
            Ustation.Ustation.Run("level create TAKEN");
            LevelDefinition.Of(HostRuntime.ActiveDesign.FindLevel("TAKEN")).Code = 102;

            string[] rows = Run(false).rows;

            Assert.Contains("Edit: Number Already Used|CURB|102", rows);
            // CURB keeps its old code because the clash stops the edit.
            Assert.NotEqual(102, LevelCodeOf("CURB"));
        }

        [Fact]
        public void Run_OnAnUnreadableStandardsFile_TellsWhy()
        {
            string bad = Path.Combine(dir, "broken.xml");
            // The declaration is valid, but CADDStandardsLookup and Levels are never closed, so
            // the file cannot be parsed.
            File.WriteAllText(bad, "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<CADDStandardsLookup>\n  <Levels>\n");
            Ustation.Ustation.Run("StandardsLevelUI levelUpdate");
            LevelUpdateForm form = Application.OpenForms.OfType<LevelUpdateForm>().Single();
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => bad))
            {
                ModalDriver.Field<Button>(form, "buttonFolder").PerformClick();
                ModalDriver.Field<Button>(form, "buttonRun").PerformClick();
                // Only each message's first line is compared; the delete step and the update step
                // each report a failure, in that order.
                Assert.Equal(new[] { "Unable To Delete Levels!", "Unable To Update Level!" }, driver.Messages.Select(m => m.Split('\n')[0]));
            }
        }

        [Fact]
        public void Save_WritesTheListToAWorkbook()
        {
            LevelUpdateForm form = Run(false).form;
            string file = Path.Combine(dir, "report.xlsx");
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => file))
                ModalDriver.Field<Button>(form, "buttonSave").PerformClick();

            using (XLWorkbook book = new XLWorkbook(file))
            {
                IXLWorksheet sheet = book.Worksheet("Report");
                Assert.Equal("Type", sheet.Cell(1, 1).GetString());
                // RangeUsed includes the header row, so subtracting one leaves the five report
                // rows; level names sit in column 2 of rows 2 to 6.
                Assert.Equal(5, sheet.RangeUsed().RowCount() - 1);
                Assert.Contains("ROAD", Enumerable.Range(2, 5).Select(r => sheet.Cell(r, 2).GetString()));
            }
        }

        private static int LevelCodeOf(string name) => LevelDefinition.Of(HostRuntime.ActiveDesign.FindLevel(name)).Code;
    }
}

/*
 * Drives the DordaDor command through an AutoCAD session and checks its Cell/Block Sync form. Each
 * test gets a fresh temp folder holding two cell libraries, a DWG block library, and its own
 * settings folder through XDG_CONFIG_HOME. Open types NETLOAD, NEW and DordaDor into an
 * AcadSession and keeps the newest DordaDor form. Paths fills the three path boxes, Sync clicks
 * Sync and pumps messages until the button is enabled again, and Blocks reads the saved library
 * back. Parallel runs are off because the tests share the process environment and
 * Application.OpenForms.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Bentley.Host;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DordaDor.Tests
{
    /// <summary>The DordaDor command typed into acad.exe's dispatch, and its Cell/Block Sync form.</summary>
    public class DordaDorTests : IDisposable
    {
        /// <summary>
        /// A GUID in "N" format, 32 hex digits with no hyphens, gives every test instance its own
        /// folder, so reruns never collide. Dispose deletes it recursively.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "dordador-" + Guid.NewGuid().ToString("N"));
        private readonly string cells, blocks, library;
        /// <summary>
        /// Read at construction so Dispose can put it back. If the variable was unset this is null,
        /// and setting it back to null removes the variable.
        /// </summary>
        private readonly string oldConfig = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
        private StringWriter output;
        /// <summary>
        /// The form the last Open found. Dispose frees it, and the null check covers tests that
        /// never opened one.
        /// </summary>
        private global::DordaDor.DordaDor form;

        public DordaDorTests()
        {
            cells = Path.Combine(dir, "Cell");
            blocks = Path.Combine(dir, "BLOCKS");
            library = Path.Combine(blocks, "library.dwg");
            // Creating Cell/more also creates Cell. The second library lives in that subfolder, so
            // the sync must search below the top cell folder to find CellC.
            Directory.CreateDirectory(Path.Combine(cells, "more"));
            Directory.CreateDirectory(blocks);
            // The settings file goes under the application-data folder: a folder of the test's own.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(dir, "config"));

            // CellA is in both libraries with different descriptions. CellB is only here, and
            // CellC only in the subfolder, with a description equal to the block's existing
            // comment.
            CellLibrary(Path.Combine(cells, "signs.cel"), ("CellA", "Desc A"), ("CellB", "Desc B"));
            CellLibrary(Path.Combine(cells, "more", "other.cel"), ("CellC", "Same C"), ("CellA", "Second A"));
            // Database(true, true) builds a new default drawing in memory. The records are
            // committed before SaveAs writes library.dwg.
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForWrite);
                bt.Add(new BlockTableRecord { Name = "CellA" });
                // These comments set the three outcomes. CellA has no comment and becomes New,
                // "old" differs from "Desc B" so CellB is Updated, and CellC already equals "Same
                // C" so it shows No Change. Other has no cell at all.
                bt.Add(new BlockTableRecord { Name = "CellB", Comments = "old" });
                bt.Add(new BlockTableRecord { Name = "CellC", Comments = "Same C" });
                bt.Add(new BlockTableRecord { Name = "Other" });
                tr.Commit();
                db.SaveAs(library, DwgVersion.Current);
            }
        }

        public void Dispose()
        {
            form?.Dispose();
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", oldConfig);
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Writes a .cel design file with one model per pair. The model name is the cell name and
        /// the model description is the text the sync copies into the block comment.
        /// </summary>
        private static void CellLibrary(string path, params (string name, string description)[] models)
        {
            var design = new DesignData { Path = path };
            foreach (var (name, description) in models) design.AddModel(name).Description = description;
            DesignFileFormat.Save(design, path);
        }

        /// <summary>Types the command; returns the form it leaves open.</summary>
        private global::DordaDor.DordaDor Open()
        {
            output = new StringWriter();
            // Each command is on its own line: NETLOAD loads the add-in from the test output
            // folder, NEW opens a drawing, and DordaDor runs the command that shows the form.
            var session = new AcadSession(new StringReader("NETLOAD " + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DordaDor.dll") + "\nNEW\nDordaDor\n"), output);
            session.Run();
            // A null LastError means no command in the script failed.
            Assert.Null(session.LastError);
            // Last picks the newest form if an earlier one is still listed.
            form = Application.OpenForms.OfType<global::DordaDor.DordaDor>().Last();
            Assert.True(form.Visible);
            return form;
        }

        /// <summary>
        /// Reaches a named control on the form through ModalDriver.Field, so tests can set and read
        /// boxes and buttons directly.
        /// </summary>
        private static T F<T>(object o, string name) => ModalDriver.Field<T>(o, name);

        /// <summary>
        /// Takes the host program's path from the caller; the cell and block boxes always get the
        /// fixture folders.
        /// </summary>
        private void Paths(string ustation)
        {
            F<TextBox>(form, "textBoxMicroStationPath").Text = ustation;
            F<TextBox>(form, "textBoxCellLibrariesPath").Text = cells;
            F<TextBox>(form, "textBoxBlockLibrariesPath").Text = blocks;
        }

        /// <summary>Clicks Sync and keeps the window messages flowing until the sync has finished.</summary>
        private string Sync()
        {
            var button = F<Button>(form, "buttonSync");
            button.PerformClick();
            // The button is disabled right after the click, which shows the sync has started; it
            // is enabled again once the sync ends.
            Assert.False(button.Enabled);
            // Pumps messages for at most 60 seconds so the form's work can run. If it never
            // finishes, the assertion below fails instead of hanging.
            var clock = Stopwatch.StartNew();
            while (!button.Enabled && clock.Elapsed < TimeSpan.FromSeconds(60)) Application.DoEvents();
            Assert.True(button.Enabled);
            return F<TextBoxBase>(form, "textboxInfo").Text;
        }

        /// <summary>
        /// Opens the saved DWG read-only with read-share and returns every block table record,
        /// including the drawing's own system blocks. The database and transaction are left open so
        /// the caller can still read the returned records.
        /// </summary>
        private static BlockTableRecord[] Blocks(string path)
        {
            var db = new Database(false, true);
            db.ReadDwgFile(path, FileOpenMode.OpenForReadAndReadShare, false, null);
            var tr = db.TransactionManager.StartTransaction();
            var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead);
            return bt.Cast<ObjectId>().Select(id => (BlockTableRecord)tr.GetObject(id, OpenMode.ForRead)).ToArray();
        }

        [Fact]
        public void DordaDor_OpensWithDefaultPaths_AndClosingKeepsThePathsForNextTime()
        {
            // A first open shows the built-in default paths.
            Open();
            Assert.Equal("C:\\PELTELINConnect10.12\\Organization-Civil\\PELTELIN\\Cell", F<TextBox>(form, "textBoxCellLibrariesPath").Text);
            Assert.Equal("C:\\PELTELIN2024.C3D\\DATA\\BLOCKS", F<TextBox>(form, "textBoxBlockLibrariesPath").Text);
            Assert.EndsWith("OpenRoadsDesigner.exe", F<TextBox>(form, "textBoxMicroStationPath").Text);
            // Sets all three boxes to non-default values. Closing the form should store them in
            // the settings under the test's config folder.
            Paths("/opt/host/ustation.exe");
            form.Close();

            // A second open must read back exactly what the first one saved.
            Open();
            Assert.Equal("/opt/host/ustation.exe", F<TextBox>(form, "textBoxMicroStationPath").Text);
            Assert.Equal(cells, F<TextBox>(form, "textBoxCellLibrariesPath").Text);
            Assert.Equal(blocks, F<TextBox>(form, "textBoxBlockLibrariesPath").Text);
        }

        [Fact]
        public void Browse_FillsTheBoxOfTheButtonsName()
        {
            Open();
            // The chosen folder need not exist; only its path is passed back through the dialog.
            string chosen = Path.Combine(dir, "chosen");
            // The folder dialog answers OK on the folder the test picks.
            using (new ModalDriver().On<Form>(f =>
            {
                ((FolderBrowserDialog)F<CommonDialog>(f, "owner")).SelectedPath = chosen;
                f.DialogResult = DialogResult.OK;
            }))
            {
                // Each browse button fills only its own box. The NotEqual check shows the block
                // box stays as it was after the cell browse.
                F<Button>(form, "buttonBrowseCellLibraries").PerformClick();
                Assert.Equal(chosen, F<TextBox>(form, "textBoxCellLibrariesPath").Text);
                Assert.NotEqual(chosen, F<TextBox>(form, "textBoxBlockLibrariesPath").Text);
                F<Button>(form, "buttonBrowseBlockLibraries").PerformClick();
                Assert.Equal(chosen, F<TextBox>(form, "textBoxBlockLibrariesPath").Text);
            }
        }

        [Fact]
        public void Sync_ReadsTheCellLibrariesAndUpdatesTheMatchingBlocks()
        {
            Open();
            // The host program path points into a folder that does not exist, so no host can be
            // started from it.
            Paths(Path.Combine(dir, "missing", "ustation.exe"));
            // The attach can't happen here: no host program runs or starts from the path, and this machine's VB
            // runtime refuses GetObject(, ProgId) without a path (error 429). So the form is handed the stand-in host's
            // COM application as the attach would give it; the failed attach is logged.
            typeof(global::DordaDor.DordaDor).GetField("microstationApplication", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .SetValue(form, new MicroStationDGN.ApplicationObjectConnector().Application);

            string info = Sync();

            Assert.Contains("Opening: signs.cel", info);
            // CellA is read twice and flagged as a duplicate. The total of 3 counts distinct names
            // (CellA, CellB, CellC) out of the four models read.
            Assert.Contains("**Duplicate** CellA", info);
            Assert.Contains("TOTAL CELLS FOUND: 3", info);
            Assert.Contains("CellA - New", info);
            Assert.Contains("CellB - Updated", info);
            Assert.Contains("CellC - No Change", info);
            Assert.Contains("Other - No Match Found", info);
            Assert.Contains("Closing: library.dwg", info);
            // The failed attach goes to the session's output, not to the form's info box.
            Assert.Contains("ERROR: Initializing Microstation", output.ToString());

            var saved = Blocks(library).ToDictionary(b => b.Name, b => b.Comments);
            // signs.cel in the top folder is read before more/other.cel, so CellA keeps "Desc A"
            // rather than "Second A".
            Assert.Equal("Desc A", saved["CellA"]);      // the first library read wins
            Assert.Equal("Desc B", saved["CellB"]);
            Assert.Equal("Same C", saved["CellC"]);
            // A block with no matching cell keeps its empty comment.
            Assert.Equal("", saved["Other"]);
        }

        [Fact]
        public void Sync_WithNoHostToAttachTo_LogsTheErrorsAndMatchesNoBlock()
        {
            Open();
            Paths(Path.Combine(dir, "missing", "ustation.exe"));
            // An old timestamp lets the test tell whether the sync rewrote the file.
            File.SetLastWriteTimeUtc(library, new DateTime(2000, 1, 1));

            string info = Sync();

            string log = output.ToString();
            Assert.Contains("ERROR: Initializing Microstation", log);
            // With no host application the cell files cannot be read. So no cells are found and
            // every block reports No Match Found.
            Assert.Contains("ERROR: Getting Cel Files", log);
            Assert.Contains("TOTAL CELLS FOUND: 0", info);
            Assert.Contains("CellA - No Match Found", info);
            Assert.Contains("DONE!", info);
            // The library is written back even though no block changed.
            Assert.True(File.GetLastWriteTimeUtc(library) > new DateTime(2000, 1, 2));   // saved even with no change
            // CellB keeps its old comment because no description was read.
            Assert.Equal("old", Blocks(library).Single(b => b.Name == "CellB").Comments);
        }
    }
}

/*
 * Runs the index swapper's Process key-in over a project folder of saved design files and checks
 * both the rewritten text on disk and the results grid. MakeFile creates and saves one file with
 * placed text; Texts reads a file back from disk, not from the active model. Process answers the
 * folder form, or cancels it when given null, copies the rows of the results form and returns
 * them, passing any messages to an optional list. Each test resets the host and works in its own
 * folder tree.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DrainageIndexSwapper.Tests
{
    /// <summary>The Process key-in typed into ustation.exe's dispatch, on drainage design files made for each test.</summary>
    public class ProcessTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "indexswap-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The folder handed to the folder form; the active file may live inside or outside it.
        /// </summary>
        private string Project => Path.Combine(dir, "project");

        public ProcessTests()
        {
            // Creates project, drainage and the nested sub folder together, so the recursion test
            // has a file two levels down.
            Directory.CreateDirectory(Path.Combine(Project, "drainage", "sub"));
            Ustation.Ustation.Reset();
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static string Quote(string path) => "\"" + path + "\"";

        /// <summary>
        /// The last file made stays the active design, which is why tests make an unrelated active
        /// file or rely on it.
        /// </summary>
        private static void MakeFile(string path, params string[] placeKeyins)
        {
            List<string> keyins = new List<string> { "file new " + Quote(path) };
            keyins.AddRange(placeKeyins);
            keyins.Add("file save");
            Ustation.Ustation.Run(keyins.ToArray());
        }

        private static string[] Texts(string path)
        {
            // Every element must carry a text value, or the indexer throws.
            return DesignFileFormat.Load(path).Models.SelectMany(m => m.Elements).Select(e => e.Values[TextData.Key]).ToArray();
        }

        /// <summary>Types the key-in; answers the folder form with the folder and keeps the results grid's rows.</summary>
        private static List<string> Process(string folder, List<string> messages = null)
        {
            // Filled by the results-form handler through the closure, since only the handler sees
            // the grid.
            List<string> rows = new List<string>();
            using (ModalDriver driver = new ModalDriver()
                .On<FormMain>(f => f.BeginInvoke(new Action(() =>
                {
                    // A null folder cancels the form so the no-input path can be tested.
                    if (folder == null) { ModalDriver.Field<Button>(f, "buttonCancel").PerformClick(); return; }
                    ModalDriver.Field<TextBox>(f, "textBoxProjectDirectory").Text = folder;
                    ModalDriver.Field<Button>(f, "buttonOK").PerformClick();
                })))
                .On<FormResults>(f => f.BeginInvoke(new Action(() =>
                {
                    foreach (DataGridViewRow row in f.dataGridViewResults.Rows)
                        rows.Add(Path.GetFileName((string)row.Cells[0].Value) + " | " + row.Cells[1].Value + " | " + row.Cells[2].Value);
                    f.Close();
                }))))
            {
                string output = Ustation.Ustation.Run("DrainageIndexSwapper Process");
                Assert.DoesNotContain("Key-in failed", output);
                // The key-in leaves its dialogs undisposed; they are disposed here, not by the finalizer thread.
                foreach (Form form in driver.Forms)
                    form.Dispose();
                // Messages are appended, so one list can gather the output of several runs in
                // order.
                messages?.AddRange(driver.Messages);
            }
            return rows;
        }

        [Fact]
        public void Process_ReplacesOldIndexTextInEveryDrainageFileBelowTheFolderAndListsIt()
        {
            string first = Path.Combine(Project, "drainage", "drxsrd01.dgn");
            string second = Path.Combine(Project, "drainage", "sub", "drxsrd02.dgn");
            string other = Path.Combine(Project, "drainage", "plan01.dgn");
            MakeFile(first, "place text 0,0 \"SEE INDEX NO. 216 FOR DETAILS\"", "place text 0,5 \"NO CHANGE\"");
            MakeFile(second, "place textnode 0,0 \"INLET\" \"INDEX NO.'S 200 AND 210\" \"INDEX NO. 260\"");
            MakeFile(other, "place text 0,0 \"INDEX NO. 216\"");
            // Made last so that a file outside the project is active during processing.
            MakeFile(Path.Combine(dir, "active.dgn"));
            Ustation.Ustation.Run("mdl load DrainageIndexSwapper");

            List<string> rows = Process(Project);

            // Only matching phrases change; "NO CHANGE" keeps its text.
            Assert.Equal(new[] { "SEE INDEX 425-061 FOR DETAILS", "NO CHANGE" }, Texts(first));
            // The text node's lines stay joined by newlines, each one rewritten on its own.
            Assert.Equal(new[] { "INLET\nINDEX 425-020\nINDEX 430-010" }, Texts(second));
            // plan01.dgn matches the pattern yet keeps its text, so only the drxsrd files in the
            // tree are touched.
            Assert.Equal(new[] { "INDEX NO. 216" }, Texts(other));
            // Sorted ordinally because the test does not fix the order the files and matches are
            // reported in.
            Assert.Equal(new[]
            {
                "drxsrd01.dgn | INDEX NO. 216 | INDEX 425-061",
                "drxsrd02.dgn | INDEX NO. 260 | INDEX 430-010",
                "drxsrd02.dgn | INDEX NO.'S 200 AND 210 | INDEX 425-020",
            }, rows.OrderBy(r => r, StringComparer.Ordinal).ToArray());
        }

        [Fact]
        public void Process_OnTheActiveFile_SavesItAndKeepsItOpen()
        {
            string active = Path.Combine(Project, "drxsrd10.dgn");
            MakeFile(active, "place text 0,0 \"INDEX NO. 273\"");
            Ustation.Ustation.Run("mdl load DrainageIndexSwapper");

            Assert.Equal(new[] { "drxsrd10.dgn | INDEX NO. 273 | INDEX 430-022" }, Process(Project));

            Assert.Equal(new[] { "INDEX 430-022" }, Texts(active));
            // The processed file stays the active design after being saved.
            Assert.Equal(active, HostRuntime.ActiveDesign.Path);
        }

        [Fact]
        public void Process_WithNoMatchOrCancelled_SaysNoMatchesAndChangesNothing()
        {
            string file = Path.Combine(Project, "drxsrd03.dgn");
            MakeFile(file, "place text 0,0 \"INDEX 425-061\"");
            Ustation.Ustation.Run("mdl load DrainageIndexSwapper");

            List<string> messages = new List<string>();
            // Text already in the new form is not matched again, so no rows appear.
            Assert.Empty(Process(Project, messages));
            Assert.Empty(Process(null, messages));

            // A cancelled folder form gives the same message as a folder with no matches.
            Assert.Equal(new[] { "No text matches found to be replaced", "No text matches found to be replaced" }, messages);
            Assert.Equal(new[] { "INDEX 425-061" }, Texts(file));
        }
    }
}

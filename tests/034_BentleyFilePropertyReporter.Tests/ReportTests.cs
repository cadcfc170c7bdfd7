/*
 * Drives the BentleyFilePropertyReporter key-in through the scripted ustation host and checks the
 * CSV it writes. The constructor resets the host, builds b.dgn and a.dgn in a fresh temp folder
 * and loads the add-in. Each test then calls Report, which arms a ModalDriver to fill FormMain and
 * to answer the save dialog with the csv path before it types the key-in. The test then reads the
 * file and the messages the driver captured. Dispose resets the host and deletes the folder, and
 * tests run one at a time because they all go through the one static host.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BentleyFilePropertyReporter.Tests
{
    /// <summary>The report key-in typed into ustation.exe's dispatch, over design files made for each test.</summary>
    public class ReportTests : IDisposable
    {
        /// <summary>
        /// The "N" format gives 32 hex digits without hyphens, so each test instance writes into a
        /// folder of its own.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "fileprops-" + Guid.NewGuid().ToString("N"));
        private readonly string designs;
        private readonly string csv;

        public ReportTests()
        {
            designs = Path.Combine(dir, "designs");
            Directory.CreateDirectory(designs);
            csv = Path.Combine(dir, "FilePropertyReport.csv");
            // The reset has to come before the design files are built, or the active file, defines
            // and loaded add-ins of an earlier test would carry over.
            Ustation.Ustation.Reset();
            // b.dgn: saved three times, two models, a level of its own that one element uses. a.dgn: the active file.
            Ustation.Ustation.Run("file new \"" + Path.Combine(designs, "b.dgn") + "\"", "file property Author Ann", "file property RevisionNumber B2",
                "level create Walls", "active level Walls", "place line 0,0 1,0", "file save", "model create Sheet", "file save",
                "file new \"" + Path.Combine(designs, "a.dgn") + "\"", "file property Author Bob", "file save",
                "mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BentleyFilePropertyReporter.dll") + "\"");
        }

        public void Dispose()
        {
            // The host is reset first, then the recursive delete removes the designs and the csv
            // together.
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>Types the key-in; the form takes the folder it opens with (or the given one) and OK, the save dialog the csv path.</summary>
        private ModalDriver Report(string folder = null)
        {
            // BeginInvoke queues the edits and the click onto the form's message loop, so they run
            // once the form is up rather than inside the handler that saw it appear.
            ModalDriver driver = new ModalDriver().On<FormMain>(f => f.BeginInvoke(new Action(() =>
            {
                // With no folder given, the form keeps the folder it opened with, which the first
                // test sets through _USTN_WORKSETSROOT.
                if (folder != null)
                    ModalDriver.Field<TextBox>(f, "textBoxFolder").Text = folder;
                ModalDriver.Field<Button>(f, "buttonOK").PerformClick();
            }))).OnFileDialog(d => csv);
            // The driver is disposed even if the key-in throws, and it is returned afterwards only
            // so callers can read its Messages.
            try
            {
                Ustation.Ustation.Run("BentleyFilePropertyReporter ShowDialog");
            }
            finally
            {
                driver.Dispose();
            }
            return driver;
        }

        [Fact]
        public void ShowDialog_WritesOneRowOfPropertiesPerDesignFileInTheWorksetFolder()
        {
            // Defining the root makes it the form's starting folder, so Report is called without a
            // folder.
            Ustation.Ustation.Run("define _USTN_WORKSETSROOT \"" + designs + "\"");

            ModalDriver driver = Report();

            Assert.Equal("Processing Complete", driver.Messages[0]);
            string[] lines = File.ReadAllLines(csv);
            // One header row and one row per design file, with a.dgn expected before b.dgn.
            Assert.Equal(3, lines.Length);
            Assert.StartsWith("Filename,Author,File Size,Revision Number,Revision Count,", lines[0]);
            string[] a = lines[1].Split(','), b = lines[2].Split(',');
            // The revision count keeps a leading space and is one more than the explicit saves:
            // a.dgn has one "file save" and expects " 2", b.dgn has two and expects " 3".
            Assert.Equal(new[] { Path.Combine(designs, "a.dgn"), "Bob", new FileInfo(Path.Combine(designs, "a.dgn")).Length.ToString(), "", " 2" },
                new[] { a[0], a[1], a[2], a[3], a[4] });
            Assert.Equal(new[] { Path.Combine(designs, "b.dgn"), "Ann", new FileInfo(Path.Combine(designs, "b.dgn")).Length.ToString(), "B2", " 3" },
                new[] { b[0], b[1], b[2], b[3], b[4] });
            Assert.Equal(new[] { "msdDesignFileFormatV8", "msdDesignFileFormatV8" }, new[] { b[10], b[11] });
            // b.dgn, which has a second model, a level of its own and a line, is expected to be
            // one higher than a.dgn in each of columns 13 to 15.
            Assert.Equal(new[] { "2", "1", "2" }, new[] { b[13], b[14], b[15] });
            Assert.Equal(new[] { "1", "0", "1" }, new[] { a[13], a[14], a[15] });
        }

        [Fact]
        public void ShowDialog_QuotesAValueWithACommaSoTheLaterColumnsStay()
        {
            // This runs against the active a.dgn, and the save is needed for the report to see the
            // new Author.
            Ustation.Ustation.Run("file property Author \"Smith, Bob\"", "file save");

            Report(designs);

            string[] lines = File.ReadAllLines(csv);
            // The comma stays inside the quoted field, so the file size is still the third value.
            Assert.StartsWith(Path.Combine(designs, "a.dgn") + ",\"Smith, Bob\"," + new FileInfo(Path.Combine(designs, "a.dgn")).Length + ",", lines[1]);
            // The last three columns match a.dgn's counts from the first test, so quoting shifted
            // nothing.
            Assert.EndsWith(",1,0,1", lines[1]);
        }

        [Fact]
        public void ShowDialog_SkipsFilesThatCannotBeOpened()
        {
            // A plain text file with a design-file extension is picked up by the scan but cannot
            // be opened.
            File.WriteAllText(Path.Combine(designs, "c.dgn"), "not a design file");

            Report(designs);

            string[] lines = File.ReadAllLines(csv);
            // Still the header plus a.dgn and b.dgn, with no row for c.dgn.
            Assert.Equal(3, lines.Length);
            Assert.DoesNotContain(lines, l => l.StartsWith(Path.Combine(designs, "c.dgn")));
        }

        [Fact]
        public void ShowDialog_OnAFolderWithoutDesignFiles_SaysSoAndWritesNoReport()
        {
            string empty = Path.Combine(dir, "empty");
            Directory.CreateDirectory(empty);

            ModalDriver driver = Report(empty);

            // The only message is the notice, with no "Processing Complete" after it.
            Assert.Equal(new[] { "No files of selected type found in folder" }, driver.Messages);
            // No csv is written, because nothing reached the save step.
            Assert.False(File.Exists(csv));
        }
    }
}

/*
 * Drives the Delete Short Elements key-in end to end and checks which elements it removes and what
 * it reports. The constructor builds a fresh design file of seven elements and loads the add-in.
 * Delete answers the dialog the key-in opens and returns the messages shown. Remaining lists the
 * surviving elements by type and id, so a test can compare before and after. Ustation state is
 * static, so each test resets it on entry and exit, and the assembly attribute keeps the tests
 * from running side by side.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using MDLAddinKeyin;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DeleteShortElements.Tests
{
    /// <summary>The Delete Short Elements key-in typed into ustation.exe's dispatch, on a design file made for each test.</summary>
    public class DeleteTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so each test gets its own folder under the
        /// temp directory.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "deleteshort-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DeleteShortElements.dll");

        public DeleteTests()
        {
            Directory.CreateDirectory(dir);
            // Clears host state a previous test may have left before the new file is made.
            Ustation.Ustation.Reset();
            // Lengths in master units: lines 1 and 5, arcs about 1.57 and 6.28, line strings 1.5 and 6, a zero-length line.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "short.dgn") + "\"",
                "place line 0,0 1,0", "place line 0,1 5,1",
                "place arc 0,0 1 0 90", "place arc 0,0 2 0 180",
                "place linestring 0,2 1,2 1,2.5", "place linestring 0,3 3,3 3,6",
                "place line 7,7 7,7",
                "mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>Types the key-in; in the dialog it opens, sets the length and boxes, pushes Delete, then closes it.</summary>
        private static List<string> Delete(string length, bool arcs, bool lines, bool lineStrings, bool points)
        {
            // BeginInvoke defers the edits to the form's message queue, so they run once the
            // dialog is showing and pumping messages, not inside the handler that first sees the
            // form.
            using (ModalDriver driver = new ModalDriver().On<MainForm>(f => f.BeginInvoke(new Action(() =>
            {
                f.textBoxLength.Text = length;
                f.checkBoxArcs.Checked = arcs;
                f.checkBoxLines.Checked = lines;
                f.checkBoxLineStrings.Checked = lineStrings;
                f.checkBoxPoints.Checked = points;
                ModalDriver.Field<Button>(f, "buttonDelete").PerformClick();
                // Closing the dialog lets the key-in, and with it Run, return.
                f.Close();
            }))))
            {
                string output = Ustation.Ustation.Run("DeleteShortElements Dialog");
                // Exactly one form must have opened; a second dialog or none fails here.
                Assert.Single(driver.Forms);
                Assert.DoesNotContain("Key-in failed", output);
                // The messages recorded while the key-in ran, such as the deleted-count line.
                return driver.Messages;
            }
        }

        private static string[] Remaining()
        {
            // Ids follow placement order, 1 to 7, as set up in the constructor.
            return HostRuntime.ActiveModel.Elements.Select(e => e.Type + " " + e.Id).ToArray();
        }

        [Fact]
        public void Delete_RemovesArcsLinesAndLineStringsShorterThanTheLength()
        {
            // With length 2, elements 1 (line of 1), 3 (arc of about 1.57) and 5 (line string of
            // 1.5) are shorter and go; 2, 4 and 6 are longer; 7 stays because the points box is
            // clear.
            List<string> messages = Delete("2", true, true, true, false);

            Assert.Equal(new[] { "3 Elements deleted" }, messages);
            Assert.Equal(new[] { "Line 2", "Arc 4", "LineString 6", "Line 7" }, Remaining());
        }

        [Fact]
        public void Delete_LeavesKindsWhoseBoxIsClear()
        {
            Assert.Equal(new[] { "1 Elements deleted" }, Delete("2", false, true, false, false));
            Assert.Equal(new[] { "Line 2", "Arc 3", "Arc 4", "LineString 5", "LineString 6", "Line 7" }, Remaining());

            Assert.Equal(new[] { "2 Elements deleted" }, Delete("2", true, false, true, false));
            Assert.Equal(new[] { "Line 2", "Arc 4", "LineString 6", "Line 7" }, Remaining());
        }

        [Fact]
        public void Delete_RemovesZeroLengthLinesOnlyWithPointsChecked()
        {
            Assert.Equal(new[] { "0 Elements deleted" }, Delete("0.5", false, true, false, false));
            Assert.Contains("Line 7", Remaining());

            Assert.Equal(new[] { "1 Elements deleted" }, Delete("0.5", false, false, false, true));
            Assert.DoesNotContain("Line 7", Remaining());
        }

        [Fact]
        public void Delete_WithAnUnreadableLength_DeletesNothingAndSaysNothing()
        {
            // An unparsable length yields no message at all, not even a zero count.
            Assert.Empty(Delete("two", true, true, true, true));
            Assert.Equal(7, Remaining().Length);
        }
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Bentley.Host;
using ClosedXML.Excel;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BoxCulvertBuilder.Tests
{
    /// <summary>The ShowDialog key-in typed into ustation.exe's dispatch, on box culvert workbooks made for each test.</summary>
    public class DrawBoxTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "boxculvert-" + Guid.NewGuid().ToString("N"));

        public DrawBoxTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "culvert.dgn") + "\"", "model 3d", "mdl load BoxCulvertBuilder");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// A workbook with the three sheets: barrels of 6 x 4 ft, 8 in walls, 4 in chamfers, 100 ft long, no skew or slope;
        /// head and cutoff walls on both sides; the four wing walls. A part left out of "parts" has no row.
        /// </summary>
        private string Workbook(int barrels, params string[] leftOut)
        {
            string file = Path.Combine(dir, "box" + barrels + ".xlsx");
            using (XLWorkbook workbook = new XLWorkbook())
            {
                IXLWorksheet box = workbook.AddWorksheet("BoxCulvert");
                Row(box, 2, "BoxData", 100, barrels, 6, 4, 8, 8, 8, 8, 4, 0, 0, 0);
                IXLWorksheet walls = workbook.AddWorksheet("HeadCutoffWall");
                int row = 2;
                foreach (string name in new[] { "LHCData", "RHCData" }.Except(leftOut))
                    Row(walls, row++, name, 12, 18, 12, 24, 6);
                IXLWorksheet wings = workbook.AddWorksheet("WingWalls");
                row = 2;
                foreach (string name in new[] { "LBWData", "LEWData", "RBWData", "REWData" }.Except(leftOut))
                    Row(wings, row++, name, 45, 10, 6, 2, 12, 12, 12, 24, 6, 6);
                workbook.SaveAs(file);
            }
            return file;
        }

        private static void Row(IXLWorksheet sheet, int row, string name, params double[] values)
        {
            sheet.Cell(row, 1).Value = name;
            for (int i = 0; i < values.Length; i++)
                sheet.Cell(row, i + 2).Value = values[i];
        }

        /// <summary>Types the key-in: answers the notice, names the workbook in formMain (cancelled if refused), and answers the validation form.</summary>
        private static List<string> Draw(string workbook, DialogResult notice = DialogResult.Yes, DialogResult? validation = null)
        {
            List<Form> shown = new List<Form>();
            using (ModalDriver driver = new ModalDriver()
                .OnMessageBox(text => text.StartsWith("This program is a tech preview") ? notice : DialogResult.OK)
                .On<formMain>(f => f.BeginInvoke(new Action(() =>
                {
                    f.textBoxFilename.Text = workbook;
                    ModalDriver.Field<Button>(f, "buttonOK").PerformClick();
                    // A name the form refuses leaves it open: the user cancels.
                    if (f.Visible)
                        ModalDriver.Field<Button>(f, "buttonCancel").PerformClick();
                })))
                .On<formDataValidation>(f => f.BeginInvoke(new Action(() =>
                {
                    shown.Add(f);
                    ModalDriver.Field<Button>(f, validation == DialogResult.OK ? "buttonOK" : "buttonCancel").PerformClick();
                }))))
            {
                string output = Ustation.Ustation.Run("BoxCulvertBuilder ShowDialog");
                Assert.DoesNotContain("Key-in failed", output);
                Assert.Equal(validation.HasValue ? 1 : 0, shown.Count);
                // The key-in leaves its dialogs undisposed; they are disposed here, not by the finalizer thread.
                foreach (Form form in driver.Forms)
                    form.Dispose();
                return driver.Messages;
            }
        }

        private static string[] Solids()
        {
            return HostRuntime.ActiveModel.Elements.Select(e => e.Type == "SmartSolid" ? e.Values["solid"] : e.Type).ToArray();
        }

        [Fact]
        public void ShowDialog_DrawsTheBarrelWithItsVoidsAndTheHeadAndCutoffWallsAsSolids()
        {
            Draw(Workbook(2));

            string[] solids = Solids();
            // The barrel, the two head walls, the two cutoff walls (wing walls are drawn by nothing); the voids added
            // while cutting are removed again.
            Assert.Equal(5, solids.Length);
            Assert.All(solids, s => Assert.StartsWith("subtract(", s));
            string barrel = solids[0];
            // Two openings of 6 x 4 ft cut from the 14 ft wide body (two 8 in sides, one 8 in inner wall), each with
            // its four chamfer bars; each head wall is cut by the finished barrel.
            Assert.StartsWith("subtract(subtract(subtract(subtract(slab(14,", barrel);
            Assert.Equal(2, Regex.Matches(barrel, @"slab\(6,").Count);
            Assert.Equal(8, Regex.Matches(barrel, @"slab\(0\.333333,").Count);
            Assert.Contains(barrel, solids[1]);
            Assert.Contains(barrel, solids[2]);
            Assert.Equal(solids.Length, HostRuntime.ActiveModel.Elements.Count);
        }

        [Fact]
        public void ShowDialog_WithAThickerBottomSlabAndASlope_SetsTheOpeningOnTheBottomSlabAndEachCutoffWallAtItsEnd()
        {
            string workbook = Workbook(1);
            using (XLWorkbook book = new XLWorkbook(workbook))
            {
                book.Worksheet("BoxCulvert").Cell(2, 7).Value = 12;
                book.Worksheet("BoxCulvert").Cell(2, 13).Value = 2;
                book.Save();
            }

            Draw(workbook);

            // The opening sits (12 in - 8 in) / 2 above the centre of the body, which is then turned by the 2% slope.
            string[] solids = Solids();
            string[] opening = Regex.Match(solids[0], @"slab\(6,[^@]*@\[([^\]]*)\]").Groups[1].Value.Split(';')[2].Trim().Split(' ');
            Assert.Equal(4.0 / 12 / 2 * Math.Cos(Math.Atan(0.02)), double.Parse(opening[3], System.Globalization.CultureInfo.InvariantCulture), 5);
            // The left (+Y) end of the 100 ft barrel is 2 ft higher than the right (-Y) end, and so is its cutoff wall.
            var elements = HostRuntime.ActiveModel.Elements;
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            Assert.Equal(2.0, (elements[3].Points.Max(p => p.Z) - elements[4].Points.Max(p => p.Z)) / uor, 5);
        }

        [Fact]
        public void ShowDialog_WithAMissingPart_AsksAndDrawsOnlyWhenAccepted()
        {
            string workbook = Workbook(1, "RHCData");

            Draw(workbook, validation: DialogResult.Cancel);
            Assert.Empty(Solids());

            Draw(workbook, validation: DialogResult.OK);
            Assert.NotEmpty(Solids());
        }

        [Fact]
        public void ShowDialog_DrawsNothingWhenTheNoticeIsDeclinedOrTheModelIs2D()
        {
            string workbook = Workbook(1);
            Assert.Equal(new[] { "This program is a tech preview of a work in progress, results are not guaranteed\r\nWould you like to proceed?" },
                Draw(workbook, DialogResult.No));
            Assert.Empty(Solids());

            Ustation.Ustation.Run("model create Plan");
            Draw(workbook);
            Assert.Empty(Solids());
        }

        [Fact]
        public void ShowDialog_WithNoSuchWorkbook_AsksForAnExistingOneAndDrawsNothing()
        {
            List<string> messages = Draw(Path.Combine(dir, "none.xlsx"));

            Assert.Equal("Choose an existing box culvert workbook (.xlsx)", messages.Last());
            Assert.Empty(Solids());
        }

        [Fact]
        public void ShowDialog_WithAWorkbookLackingItsSheets_ReportsTheErrorAndTheIncompleteData()
        {
            string file = Path.Combine(dir, "empty.xlsx");
            using (XLWorkbook workbook = new XLWorkbook())
            {
                workbook.AddWorksheet("Other");
                workbook.SaveAs(file);
            }

            List<string> messages = Draw(file);

            Assert.Equal(3, messages.Count);
            Assert.StartsWith("Error processing input", messages[1]);
            Assert.StartsWith("Incomplete Box data encountered", messages[2]);
            Assert.Empty(Solids());
        }
    }
}

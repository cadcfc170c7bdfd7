/*
 * Drives the DrawShape key-in through the host's Run method: the constructor resets the host,
 * opens a new design file in a per-test folder, loads the add-in and starts the key-in, which
 * opens the shape selection form. Tests then pick a type, a size and a weight in the form's combo
 * boxes in that order, and key in a data point. Placed reads the active model back as element
 * kinds with their extents in master units. Other tests drive the form's table-loading menu
 * handler with a built zip or text file as the file dialog's answer, or close the form to check
 * that the tool ends. Dispose closes leftover forms and resets the host so no tool or model state
 * carries into the next test.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MileRix.Tests
{
    /// <summary>
    /// The DrawShape key-in through ustation.exe's dispatch: its form, filled from the shapes table shipped beside the
    /// add-in, chooses a section, and a data point places it.
    /// </summary>
    public class DrawShapeTests : IDisposable
    {
        /// <summary>
        /// A new folder per test instance, deleted with everything in it on Dispose.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "milerix-" + Guid.NewGuid().ToString("N"));

        public DrawShapeTests()
        {
            Directory.CreateDirectory(dir);
            // Reset first so no model, tool or loaded add-in from an earlier test is left; the
            // key-ins then run in order: new file, load, start the tool.
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "steel.dgn") + "\"", "mdl load MileRix", "MileRix DrawShape");
        }

        public void Dispose()
        {
            // ToList snapshots OpenForms before closing changes it.
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                form.Close();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static Form SelectionForm()
        {
            // Matched by type name; Single fails unless exactly one selection form is open.
            return Application.OpenForms.Cast<Form>().Single(f => f.GetType().Name == "ShapeSelectionForm");
        }

        private static void Choose(string box, string item)
        {
            ComboBox list = ModalDriver.Field<ComboBox>(SelectionForm(), box);
            // Items are matched by their text; each selection fills the next combo box, so callers
            // choose type, then size, then weight.
            list.SelectedItem = list.Items.Cast<object>().Single(i => i.ToString() == item);
        }

        /// <summary>The placed elements' kinds and their plan extents in master units (x0, y0, x1, y1, 3 decimals).</summary>
        private static string[] Placed()
        {
            // Divides stored coordinates by units per master unit, so extents come out in master
            // units.
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            // For W10X20 at point 5,5: 5 in / 12 = 0.4167 ft, half of it either side of x 5 gives
            // 4.792 and 5.208; 10 in / 12 = 0.833 ft above y 5 gives 5.833. Whole values print
            // without decimals ("5").
            return HostRuntime.ActiveModel.Elements.Select(e => e.Type + " " + string.Join(",", new[]
            {
                e.Points.Min(p => p.X), e.Points.Min(p => p.Y), e.Points.Max(p => p.X), e.Points.Max(p => p.Y),
            }.Select(v => (v / uor).ToString("0.###", System.Globalization.CultureInfo.InvariantCulture)))).ToArray();
        }

        [Fact]
        public void DrawShape_PlacesTheChosenSectionAtTheDataPoint()
        {
            Choose("type_Combobox", "W");
            Choose("name_Combobox", "10");
            Choose("comboBox3", "20");
            Ustation.Ustation.Run("point absolute 5,5");

            // W10X20 of the table: 10 in deep, 5 in wide, its flange's middle at the point (feet).
            Assert.Equal(new[] { "ComplexShape 4.792,5,5.208,5.833" }, Placed());
            // Pins the number of comma-separated entries in the element's components value for
            // this shape.
            Assert.Equal(13, HostRuntime.ActiveModel.Elements[0].Values["components"].Split(',').Length);
            // The tool stays active after a placement, so further points can place more shapes.
            Assert.Equal("DrawShape", HostRuntime.ActiveTool.GetType().Name);
        }

        [Fact]
        public void DrawShape_AChannelIsDrawnWithItsFilletArcs()
        {
            Choose("type_Combobox", "C");
            Choose("name_Combobox", "8");
            Choose("comboBox3", "10");
            Ustation.Ustation.Run("point absolute 0,0");

            string[] placed = Placed();
            Assert.Single(placed);
            Assert.StartsWith("ComplexShape ", placed[0]);
            Assert.Contains("Arc", HostRuntime.ActiveModel.Elements[0].Values["components"]);
        }

        [Fact]
        public void DrawShape_WithNoSectionChosen_PlacesNothing()
        {
            Choose("type_Combobox", "W");
            // Only the type is chosen, so no size or weight is set and the point places nothing.
            Ustation.Ustation.Run("point absolute 5,5");

            Assert.Empty(Placed());
        }

        /// <summary>A zip holding a shapes table with one W16X50 (and, with extra, a second file).</summary>
        private string Zip(bool extra)
        {
            string table = Path.Combine(dir, "shapes.xlsx");
            using (ClosedXML.Excel.XLWorkbook workbook = new ClosedXML.Excel.XLWorkbook())
            {
                // The first sheet is a filler, so the table is reached by the "Database" sheet's
                // name; its one shape sits on row 2.
                workbook.AddWorksheet("Notes");
                ClosedXML.Excel.IXLWorksheet sheet = workbook.AddWorksheet("Database");
                sheet.Cell(2, 1).Value = "W";
                sheet.Cell(2, 3).Value = "W16X50";
                foreach (int column in new[] { 7, 12, 17, 20, 25 })
                    sheet.Cell(2, column).Value = 1.0;
                workbook.SaveAs(table);
            }
            string zip = Path.Combine(dir, extra ? "two.zip" : "one.zip");
            using (System.IO.Compression.ZipArchive archive = System.IO.Compression.ZipFile.Open(zip, System.IO.Compression.ZipArchiveMode.Create))
            {
                System.IO.Compression.ZipFileExtensions.CreateEntryFromFile(archive, table, "shapes.xlsx");
                if (extra)
                    System.IO.Compression.ZipFileExtensions.CreateEntryFromFile(archive, table, "copy.xlsx");
            }
            // The workbook file is removed once packed, so only the zip is left to load.
            File.Delete(table);
            return zip;
        }

        [Fact]
        public void LoadAISCTable_FromAOneFileZip_ReadsItsShapes_AndRefusesAZipOfMore()
        {
            // The file dialog answers with the zip path, and the menu handler is called directly
            // with no sender.
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => Zip(false)))
                ModalDriver.Call(SelectionForm(), "loadAISCTableToolStripMenuItem_Click", null, EventArgs.Empty);
            Choose("type_Combobox", "W");
            // Loading W16X50 adds "16" to the size list, the part between the type letter and the
            // "X".
            Assert.Contains("16", ModalDriver.Field<ComboBox>(SelectionForm(), "name_Combobox").Items.Cast<object>().Select(i => i.ToString()));

            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => Zip(true)))
            {
                ModalDriver.Call(SelectionForm(), "loadAISCTableToolStripMenuItem_Click", null, EventArgs.Empty);
                // With two entries the zip is refused and the message box text is captured.
                Assert.Contains("There are too many files in this ZIP.", driver.Messages);
            }
        }

        /// <summary>A space-delimited table with two W rows: each row stays its own shape.</summary>
        [Fact]
        public void LoadAISCTable_FromADelimitedFile_KeepsEachRow()
        {
            string table = Path.Combine(dir, "shapes.txt");
            File.WriteAllLines(table, new[] { "W33X118 1 32.9 0.55 11.5 0.74 1.54", "W36X135 1 35.6 0.6 12.0 0.79 1.54" });
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => table))
                ModalDriver.Call(SelectionForm(), "loadAISCTableToolStripMenuItem_Click", null, EventArgs.Empty);
            Choose("type_Combobox", "W");

            var sizes = ModalDriver.Field<ComboBox>(SelectionForm(), "name_Combobox").Items.Cast<object>().Select(i => i.ToString()).ToList();
            // W33X118 and W36X135 give sizes "33" and "36"; both rows are kept.
            Assert.Contains("33", sizes);
            Assert.Contains("36", sizes);
        }

        [Fact]
        public void ClosingTheForm_EndsTheToolAndClearsTheLists()
        {
            Choose("type_Combobox", "W");
            Form form = SelectionForm();

            form.Close();

            // The form is read after closing: the tool is gone and the type and size lists are
            // emptied.
            Assert.Null(HostRuntime.ActiveTool);
            Assert.Empty(ModalDriver.Field<ComboBox>(form, "type_Combobox").Items);
            Assert.Empty(ModalDriver.Field<ComboBox>(form, "name_Combobox").Items);
        }
    }
}

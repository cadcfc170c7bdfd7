/*
 * Tests the Cell Splatter window through the Ustation host. The constructor builds a one-cell
 * library and a design holding a square, a circle and an open line, then loads the add-in and
 * opens its window. Start loads that library into the window, picks the Tree cell, sets quantity
 * and scale, and pushes a button handler. Host "point absolute" key-ins then act as data points
 * for the tool that was installed. Cells, X and Y read back the placed cells from the active model
 * in master units.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Bentley.Host;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CellSplatter.Tests
{
    /// <summary>
    /// The Cell Splatter window opened by its key-in through ustation.exe's dispatch, its tools driven by data points,
    /// on a design file with a 10 x 10 square, a circle of radius 4 about 30,5 and an open line, and a cell library made
    /// for the tests.
    /// </summary>
    public class CellSplatterTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "cellsplatter-" + Guid.NewGuid().ToString("N"));
        private readonly string library;

        public CellSplatterTests()
        {
            Directory.CreateDirectory(dir);
            library = Path.Combine(dir, "trees.cel");
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + library + "\"", "model create Tree", "place line -0.5,0 0.5,0", "file save",
                "file new \"" + Path.Combine(dir, "site.dgn") + "\"",
                "place shape 0,0 10,0 10,10 0,10", "place arc 30,5 4 0 360", "place line 50,0 60,0",
                "mdl load CellSplatter", "CellSplatter Open");
        }

        public void Dispose()
        {
            // The list is copied before closing, so the window opened for one test does not remain
            // in the next.
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                form.Close();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>Chooses the library's cell and the settings in the open window, then pushes one of its buttons.</summary>
        private void Start(string button, int quantity, int scale = 1, int maximumScale = 1, bool randomScale = false)
        {
            // The window that the constructor's "CellSplatter Open" key-in opened.
            CellSplatterForm form = Keyins.cellSplatterForm;
            ModalDriver.Call(form, "LoadCellLibrary", library);
            ComboBox cellList = ModalDriver.Field<ComboBox>(form, "comboBoxCell");
            // The combo's items are CellData; Single requires exactly one cell named Tree.
            cellList.SelectedItem = cellList.Items.Cast<CellSplatterData.CellData>().Single(c => c.CellName == "Tree");
            ModalDriver.Field<NumericUpDown>(form, "numericUpDownQuantity").Value = quantity;
            ModalDriver.Field<NumericUpDown>(form, "numericUpDownScale").Value = scale;
            ModalDriver.Field<NumericUpDown>(form, "numericUpDownMaximumScale").Value = maximumScale;
            ModalDriver.Field<CheckBox>(form, "checkBoxRandomScale").Checked = randomScale;
            ModalDriver.Call(form, button, null, EventArgs.Empty);
        }

        /// <summary>
        /// Every cell element in the active model; the design holds none before a tool places some.
        /// </summary>
        private static List<ElementData> Cells()
        {
            return HostRuntime.ActiveModel.Elements.Where(e => e.Type == "Cell").ToList();
        }

        /// <summary>A cell's origin in master units.</summary>
        private static double X(ElementData cell) => cell.Points[0].X / HostRuntime.ActiveModel.UorPerMaster;
        /// <summary>
        /// Points are in units of resolution, so dividing by UorPerMaster gives master units: a
        /// cell at 3 master units reads back as 3.
        /// </summary>
        private static double Y(ElementData cell) => cell.Points[0].Y / HostRuntime.ActiveModel.UorPerMaster;

        [Fact]
        public void SplatterInElement_PlacesTheQuantityOfCellsInsideThePickedShape()
        {
            // Scales are drawn at random between 1 and the maximum of 3.
            Start("buttonFence_Click", 25, 1, 3, randomScale: true);
            // The point 5,0 lies on the square's bottom edge, which picks the square.
            Ustation.Ustation.Run("point absolute 5,0");

            List<ElementData> cells = Cells();
            Assert.Equal(25, cells.Count);
            Assert.All(cells, c =>
            {
                Assert.Equal("Tree", c.Values["name"]);
                Assert.InRange(X(c), 0, 10);
                Assert.InRange(Y(c), 0, 10);
                // InRange includes both bounds, so cells on the square's edges and scales of
                // exactly 1 or 3 pass.
                Assert.InRange(c.Number("scale"), 1, 3);
            });
            // The tool ends itself once the quantity is placed.
            Assert.Null(HostRuntime.ActiveTool);
        }

        [Fact]
        public void SplatterInElement_InACircle_KeepsEveryCellInsideIt()
        {
            Start("buttonFence_Click", 15);
            // The point 34,5 lies on the circle about 30,5 with radius 4.
            Ustation.Ustation.Run("point absolute 34,5");

            List<ElementData> cells = Cells();
            Assert.Equal(15, cells.Count);
            // The distance from the centre 30,5 must not exceed the radius 4.
            Assert.All(cells, c => Assert.InRange(Math.Sqrt(Math.Pow(X(c) - 30, 2) + Math.Pow(Y(c) - 5, 2)), 0, 4));
        }

        [Fact]
        public void SplatterInElement_OnAnOpenElement_PlacesNothingAndEndsTheTool()
        {
            Start("buttonFence_Click", 5);
            // The point 55,0 lies on the open line, which has no inside to fill.
            Ustation.Ustation.Run("point absolute 55,0");

            Assert.Empty(Cells());
            Assert.Null(HostRuntime.ActiveTool);
        }

        [Fact]
        public void SplatterInElement_OnAShapeWithNoInterior_PlacesNothingAndEnds()
        {
            // Three collinear points make a shape with no area.
            Ustation.Ustation.Run("place shape 20,0 25,0 28,0");
            Start("buttonFence_Click", 5);
            // If the data point never returns, the test fails with this message after 30 s instead
            // of blocking.
            Assert.True(Task.Run(() => Ustation.Ustation.Run("point absolute 25,0")).Wait(30000), "placement never ends");

            Assert.Empty(Cells());
            Assert.Null(HostRuntime.ActiveTool);
        }

        [Fact]
        public void PlaceCells_PlacesOneCellAtEachDataPointUntilReset()
        {
            // Quantity 1 with scale 2: each data point places one cell at scale 2.
            Start("buttonPlace_Click", 1, 2);
            Ustation.Ustation.Run("point absolute 3,4", "point absolute 6,7");

            // Each cell is formatted as "x,y xscale", so the point 3,4 at scale 2 gives "3,4 x2".
            Assert.Equal(new[] { "3,4 x2", "6,7 x2" }, Cells().Select(c => X(c) + "," + Y(c) + " x" + c.Number("scale")).ToArray());

            // A reset ends the placement tool.
            Ustation.Ustation.Run("reset");
            Assert.Null(HostRuntime.ActiveTool);
        }

        [Fact]
        public void Buttons_WithoutACell_AskForOneAndInstallNoTool()
        {
            using (ModalDriver driver = new ModalDriver())
            {
                // Start is never called, so no library or cell is chosen; the driver records the
                // box text.
                ModalDriver.Call(Keyins.cellSplatterForm, "buttonPlace_Click", null, EventArgs.Empty);
                Assert.Equal(new[] { "Choose a cell library and a cell" }, driver.Messages);
            }
            Assert.Null(HostRuntime.ActiveTool);
        }
    }
}

/*
 * Runs the drainage cell builder's key-ins against a fresh cell library and checks the cell models
 * it writes. The constructor makes the library, creates the four levels the builder draws on and
 * loads the application. Create fills the builder form with one fixed inlet, lets a test change
 * more fields through a callback, presses Create and returns the messages shown. Tests then read
 * the 3D and 2D models back from the active design by name. Host state is reset around each test
 * and tests never run in parallel.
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

namespace DrainageCellBuilder.Tests
{
    /// <summary>The cell builder opened by its key-in through ustation.exe's dispatch, in a cell library made for each test.</summary>
    public class CellBuilderTests : IDisposable
    {
        /// <summary>
        /// A new folder per test instance, so libraries from separate tests never collide.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "drainagecells-" + Guid.NewGuid().ToString("N"));

        public CellBuilderTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            // The levels must exist before the builder runs; the symbology names levels by name.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "drainage.cel") + "\"",
                "level create \"Drainage Structure 2D\"", "level create \"Drainage Structure 3D\"", "level create \"Drainage Weir\"", "level create \"Cell Anchor\"",
                "mdl load DrainageCellBuilder");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>Types the key-in; in the form enters a 4 x 6 x 5 inlet, 0.5 walls, a 2 x 3 grate, a front weir and a round back orifice, then creates.</summary>
        private static List<string> Create(string keyin = "DrainageCellBuilder Open", Action<FormMain> more = null)
        {
            using (ModalDriver driver = new ModalDriver().On<FormMain>(f => f.BeginInvoke(new Action(() =>
            {
                ModalDriver.Field<TextBox>(f, "textBox_structureCellName").Text = "INLET";
                ModalDriver.Field<TextBox>(f, "textBox_finalCellNameBase").Text = "DR_";
                ModalDriver.Field<TextBox>(f, "textBox_structureDescription").Text = "Type C inlet";
                ModalDriver.Field<NumericUpDown>(f, "numeric_StructureWidth").Value = 4; ModalDriver.Field<NumericUpDown>(f, "numeric_StructureLength").Value = 6; ModalDriver.Field<NumericUpDown>(f, "numeric_StructureDepth").Value = 5;
                ModalDriver.Field<NumericUpDown>(f, "numeric_FrontThickness").Value = 0.5M; ModalDriver.Field<NumericUpDown>(f, "numeric_BackThickness").Value = 0.5M;
                ModalDriver.Field<NumericUpDown>(f, "numeric_LeftThickness").Value = 0.5M; ModalDriver.Field<NumericUpDown>(f, "numeric_RightThickness").Value = 0.5M;
                ModalDriver.Field<NumericUpDown>(f, "numeric_GrateWidth").Value = 2; ModalDriver.Field<NumericUpDown>(f, "numeric_GrateLength").Value = 3; ModalDriver.Field<NumericUpDown>(f, "numeric_GrateDepth").Value = 0.25M;
                ModalDriver.Field<CheckBox>(f, "checkFrontWeir").Checked = true; ModalDriver.Field<TextBox>(f, "textFrontWeirs").Text = "1.5 x 0.5";
                ModalDriver.Field<CheckBox>(f, "checkBackOrifice").Checked = true; ModalDriver.Field<TextBox>(f, "textBackOrifices").Text = "round 1 2 0";
                // Runs after the defaults and before Create, so a test can override any field set
                // above.
                more?.Invoke(f);
                ModalDriver.Field<Button>(f, "buttonCreate").PerformClick();
                f.Close();
            }))))
            {
                // keyin defaults to the normal open command; the admin test passes its own.
                string output = Ustation.Ustation.Run(keyin);
                Assert.DoesNotContain("Key-in failed", output);
                // The key-in leaves its dialogs undisposed; they are disposed here, not by the finalizer thread.
                foreach (Form form in driver.Forms)
                    form.Dispose();
                // An empty list means the builder raised no warning dialogs.
                return driver.Messages;
            }
        }

        /// <summary>
        /// Looks the model up by name in the active design; the builder names models from the base,
        /// the cell name and a 3D or 2D suffix.
        /// </summary>
        private static ModelData Model(string name) => HostRuntime.ActiveDesign.FindModel(name);

        [Fact]
        public void CreateCells_Draws3DAnd2DCellModelsOfTheStructure()
        {
            Assert.Empty(Create());

            // "DR_" + "INLET" + "_3D" or "_2D" from the form fields set in Create.
            ModelData model3D = Model("DR_INLET_3D"), model2D = Model("DR_INLET_2D");
            Assert.True(model3D.Is3D);
            Assert.False(model2D.Is3D);
            Assert.Equal("Type C inlet", model3D.Description);
            // 3D: anchor line, elevation and bottom anchor points, and the box: outer less inner, grate, weir and orifice.
            Assert.Equal(new[] { "Line", "Line", "Line", "SmartSolid" }, model3D.Elements.Select(e => e.Type).ToArray());
            // The fourth element is the SmartSolid; its "solid" value is a text form of the
            // construction tree.
            string solid = model3D.Elements[3].Values["solid"];
            // The template slab's level, colour and line style (by level) carry to the solid made from it.
            Assert.Equal("Drainage Structure 3D", model3D.Elements[3].Level);
            Assert.Equal(new[] { "-1", "ByLevel" }, new[] { model3D.Elements[3].Values["color"], model3D.Elements[3].Values["style"] });
            // Everything raised by half the depth so the box stands on the origin.
            Assert.StartsWith("subtract(subtract(subtract(subtract(slab(4,6,5)@[1 0 0 0; 0 1 0 0; 0 0 1 2.5],slab(3,5,5)@", solid);
            // The grate opening uses the 2 x 3 size and the 0.25 grate depth.
            Assert.Contains("slab(2,3,0.25)@", solid);
            // The "1.5 x 0.5" weir text gives the first two sizes.
            Assert.Contains("slab(1.5,0.5,0.5)@", solid);
            Assert.Contains("cylinder(0.5,0.5)@", solid);
            // 2D: outer, inner and grate outlines (12 lines) on the outline level, the weir's two sides, anchor line and insertion point.
            Assert.Equal(16, model2D.Elements.Count);
            Assert.Equal(12, model2D.Elements.Count(e => e.Level == "Drainage Structure 2D"));
            Assert.Equal(2, model2D.Elements.Count(e => e.Level == "Drainage Weir"));
            // Elements without a "class" value are skipped rather than failing the lookup.
            Assert.Equal(2, model2D.Elements.Count(e => e.Values.TryGetValue("class", out string c) && c == "Construction"));
        }

        [Fact]
        public void CreateCells_SideWallParts_CutThroughTheWallAndUseTheirOwnOverlap()
        {
            // Adds a square left orifice and a left skimmer with its own 0.5 overlap on top of the
            // default inlet.
            Create(more: f =>
            {
                ModalDriver.Field<CheckBox>(f, "checkLeftOrifice").Checked = true; ModalDriver.Field<TextBox>(f, "textLeftOrifices").Text = "square 1 2 0";
                ModalDriver.Field<CheckBox>(f, "checkLeftSkimmer").Checked = true; ModalDriver.Field<NumericUpDown>(f, "numericLeftSkimmerLength").Value = 2;
                ModalDriver.Field<NumericUpDown>(f, "numericLeftSkimmerDepth").Value = 1; ModalDriver.Field<NumericUpDown>(f, "numericLeftSkimmerThickness").Value = 0.25M;
                ModalDriver.Field<NumericUpDown>(f, "numericLeftSkimmerOverlap").Value = 0.5M;
            });

            // More than one SmartSolid is expected here, so all of them are gathered before
            // searching.
            string[] solids = Model("DR_INLET_3D").Elements.Where(e => e.Type == "SmartSolid").Select(e => e.Values["solid"]).ToArray();
            // The square orifice is the 0.5 wall thick along X and 1 wide along the wall.
            Assert.Contains(solids, s => s.Contains("slab(0.5,1,1)@[1 0 0 -1.75;"));
            // The 2 long skimmer overlaps the 4 wide box by its own 0.5: centred at -2 - 1 + 0.5.
            Assert.Contains(solids, s => s.StartsWith("subtract(slab(2,6.5,1)@[1 0 0 -2.5;"));
        }

        [Fact]
        public void CreateCells_RefusesAModelNameThatExists_AndStillMakesTheOtherHalf()
        {
            // A model already holding the 3D name makes the builder refuse that half.
            Ustation.Ustation.Run("model create DR_INLET_3D");

            List<string> messages = Create();

            Assert.Equal(new[] { "Cell cannot be created a 3D model named :DR_INLET_3D already exists" }, messages);
            // The pre-made model stays empty: nothing is drawn into a model the builder did not
            // create.
            Assert.Empty(Model("DR_INLET_3D").Elements);
            Assert.NotEmpty(Model("DR_INLET_2D").Elements);
        }

        [Fact]
        public void Open_OutsideACellLibrary_SaysSoAndOpensNoForm()
        {
            // Switching to a .dgn file leaves no cell library active.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "plan.dgn") + "\"");
            // A driver with no handlers still records any message or form the key-in raises.
            using (ModalDriver driver = new ModalDriver())
            {
                Ustation.Ustation.Run("DrainageCellBuilder Open");
                Assert.Equal(new[] { "Cels must be created in a *.cel file, you are currently not in a cel file.\r\nProgram aborted" }, driver.Messages);
                Assert.Empty(driver.Forms);
            }
        }

        [Fact]
        public void AdminMode_OpensTheSymbologyForChange_AndItsLevelsAreUsed()
        {
            // Stays null if the callback never ran, and Assert.True then fails on null.
            bool? enabled = null;
            // The level must exist for the changed symbology to take effect on the drawn lines.
            Ustation.Ustation.Run("level create Outlines");
            Create("DrainageCellBuilder Admin", f =>
            {
                PropertyGrid grid = ModalDriver.Field<PropertyGrid>(f, "propertyGridSymbology");
                enabled = grid.Enabled;
                object symbology = grid.SelectedObject;
                // Set by reflection because the grid's selected object is not a type this project
                // references.
                symbology.GetType().GetProperty("Structure2DLevelName").SetValue(symbology, "Outlines");
            });

            Assert.True(enabled);
            // All 12 outline lines move from the default outline level to the one set in the grid.
            Assert.Equal(12, Model("DR_INLET_2D").Elements.Count(e => e.Level == "Outlines"));
        }
    }
}

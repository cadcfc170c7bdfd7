/*
 * Drives the DeCloak command end to end. Each test builds a small drawing with one visible entity
 * and two hidden ones, and feeds a scripted command sequence to an AcadSession: load the plugin,
 * open the drawing, run DeCloak, answer prompts and save. It then reopens the saved file to check
 * the entities. The handler given to ModalDriver.On<MainForm> sets the form's check boxes and
 * clicks its buttons as a user would. Values read from the form are copied into locals, because
 * the form is gone when the asserts run. Prompt answers such as "1" or "0.25" are extra input
 * lines placed after "DeCloak", in the order the buttons ask for them.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using ObjectDeCloaker;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ObjectDeCloaker.Tests
{
    /// <summary>The DeCloak command, typed into acad.exe's dispatch on a drawing made for each test.</summary>
    public class DeCloakTests : IDisposable
    {
        /// <summary>
        /// A fresh folder name per test instance; xUnit builds a new instance for each test, so the
        /// constructor and Dispose bracket every test with its own drawing.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "decloak-" + Guid.NewGuid().ToString("N"));
        private readonly string drawing;
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ObjectDeCloaker.dll");

        public DeCloakTests()
        {
            Directory.CreateDirectory(dir);
            drawing = Path.Combine(dir, "hidden.dwg");
            // Model space: a visible line and two hidden ones; layers 0, Walls and an attached drawing's layer.
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                // The pipe in the second name marks it as a layer belonging to an attached
                // drawing, which the layer list is expected to skip.
                var lt = (LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForWrite);
                lt.Add(new LayerTableRecord { Name = "Walls" });
                lt.Add(new LayerTableRecord { Name = "Site|Roads" });
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                // Append order matters: Entities reads model space back in this order, and the
                // tests treat index 0 as the visible line and the rest as the two hidden entities
                // DeCloak should count.
                ms.AppendEntity(new Line(new Point3d(0, 0, 0), new Point3d(1, 0, 0)));
                ms.AppendEntity(new Line(new Point3d(0, 1, 0), new Point3d(1, 1, 0)) { Visible = false });
                ms.AppendEntity(new Circle(new Point3d(5, 5, 0), Vector3d.ZAxis, 2) { Visible = false });
                tr.Commit();
                // Saved after Commit, so the file holds the added layers and entities.
                db.SaveAs(drawing, DwgVersion.Current);
            }
        }

        /// <summary>
        /// Removes the folder together with the drawing and anything the session saved into it.
        /// </summary>
        public void Dispose() => Directory.Delete(dir, true);

        /// <summary>
        /// Joins the command lines with newlines into the session's input and captures its output;
        /// the returned session exposes LastError for the caller to check.
        /// </summary>
        private (AcadSession session, StringWriter output) Run(ModalDriver driver, params string[] lines)
        {
            var output = new StringWriter();
            var session = new AcadSession(new StringReader(string.Join("\n", lines)), output);
            session.Run();
            return (session, output);
        }

        private static T F<T>(Form f, string name) => ModalDriver.Field<T>(f, name);

        private static Entity[] Entities(string path)
        {
            // Built without default content, so after reading the file, model space holds exactly
            // what the test run left in the drawing.
            var db = new Database(false, true);
            db.ReadDwgFile(path, FileOpenMode.OpenForReadAndReadShare, false, null);
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                // The entities are put into an array while the transaction is still open; callers
                // index the result in model-space order.
                return ms.Cast<ObjectId>().Select(id => (Entity)tr.GetObject(id, OpenMode.ForRead)).ToArray();
            }
        }

        [Fact]
        public void DeCloak_ShowsHiddenEntitiesOnTheChosenLayerColourAndWeight()
        {
            // Filled inside the form handler, since the form's controls can only be read while the
            // dialog is up.
            string[] layers = null;
            string weightLabel = null;
            bool comboBefore = true, comboAfter = false, byLayerLabel = true;
            using (var driver = new ModalDriver().On<MainForm>(f =>
            {
                // Read before any box is ticked: the layers offered, and whether the combo box
                // starts enabled.
                layers = F<ComboBox>(f, "comboBoxLayer").Items.Cast<string>().ToArray();
                comboBefore = F<ComboBox>(f, "comboBoxLayer").Enabled;
                // Ticking the layer box is expected to enable the combo box.
                F<CheckBox>(f, "checkBoxLayer").Checked = true;
                comboAfter = F<ComboBox>(f, "comboBoxLayer").Enabled;
                F<ComboBox>(f, "comboBoxLayer").Text = "Walls";
                F<CheckBox>(f, "checkBoxColor").Checked = true;
                F<Button>(f, "buttonColor").PerformClick();      // answers "1" (red)
                // Once a colour is picked, the ByLayer label is expected to be hidden.
                byLayerLabel = F<Label>(f, "labelByLayer").Visible;
                F<CheckBox>(f, "checkBoxWeight").Checked = true;
                F<Button>(f, "buttonWeight").PerformClick();     // answers "0.25"
                weightLabel = F<Label>(f, "labelWeight").Text;
                F<Button>(f, "buttonProcess").PerformClick();
            }))
            {
                // The lines after DeCloak answer the colour and weight prompts in the order
                // buttonColor and then buttonWeight were clicked; SAVE writes the result back to
                // the same drawing.
                var (session, output) = Run(driver, "NETLOAD " + Plugin, "OPEN " + drawing, "DeCloak", "1", "0.25", "SAVE");
                Assert.Null(session.LastError);
                // Only the two hidden entities count as processed; the visible line does not.
                Assert.Equal(new[] { "Entities processed: 2" }, driver.Messages);
            }

            Assert.Equal(new[] { "0", "Walls" }, layers);               // the attached drawing's layer is left out
            Assert.False(comboBefore);
            Assert.True(comboAfter);
            Assert.False(byLayerLabel);
            Assert.Equal("0.25 mm", weightLabel);

            var e = Entities(drawing);
            Assert.All(e, x => Assert.True(x.Visible));
            Assert.Equal("0", e[0].Layer);                              // the visible line is left alone
            Assert.True(e[0].Color.IsByLayer);
            // Skip(1) leaves the hidden line and circle, both expected on Walls with colour index
            // 1 and a 0.25 mm weight.
            Assert.All(e.Skip(1), x =>
            {
                Assert.Equal("Walls", x.Layer);
                Assert.Equal(1, x.Color.ColorIndex);
                Assert.Equal(LineWeight.LineWeight025, x.LineWeight);
            });
        }

        [Fact]
        public void DeCloak_WithNoOptionTicked_OnlyShowsTheHiddenEntities()
        {
            // With nothing ticked, processing only makes the hidden entities visible.
            using (var driver = new ModalDriver().On<MainForm>(f => F<Button>(f, "buttonProcess").PerformClick()))
            {
                Run(driver, "NETLOAD " + Plugin, "OPEN " + drawing, "DeCloak", "SAVE");
                Assert.Equal(new[] { "Entities processed: 2" }, driver.Messages);
            }
            var e = Entities(drawing);
            // Every entity stays on layer 0 with ByLayer colour and weight.
            Assert.All(e, x => { Assert.True(x.Visible); Assert.Equal("0", x.Layer); Assert.True(x.Color.IsByLayer); Assert.Equal(LineWeight.ByLayer, x.LineWeight); });
        }

        [Fact]
        public void DeCloak_WeightTickedButNeverChosen_KeepsByLayer()
        {
            // The weight box is ticked, but buttonWeight is never clicked and no weight answer is
            // in the input, so no weight is ever chosen.
            using (var driver = new ModalDriver().On<MainForm>(f =>
            {
                F<CheckBox>(f, "checkBoxWeight").Checked = true;
                F<Button>(f, "buttonProcess").PerformClick();
            }))
                Run(driver, "NETLOAD " + Plugin, "OPEN " + drawing, "DeCloak", "SAVE");
            Assert.All(Entities(drawing), x => Assert.Equal(LineWeight.ByLayer, x.LineWeight));
        }

        [Fact]
        public void DeCloak_Cancelled_ChangesNothingAndReportsNothing()
        {
            using (var driver = new ModalDriver().On<MainForm>(f =>
            {
                F<CheckBox>(f, "checkBoxLayer").Checked = true;
                // button3 cancels the dialog, so nothing is processed.
                F<Button>(f, "button3").PerformClick();
            }))
            {
                Run(driver, "NETLOAD " + Plugin, "OPEN " + drawing, "DeCloak", "SAVE");
                // On cancel, no processed-count message is shown.
                Assert.Empty(driver.Messages);
            }
            // Visibility matches the drawing as built: only the first entity is visible.
            Assert.Equal(new[] { true, false, false }, Entities(drawing).Select(x => x.Visible));
        }

        [Fact]
        public void DeCloak_ColourTickedButNeverChosen_FailsAndKeepsTheDrawing()
        {
            // The colour box is ticked but the colour dialog is cancelled, so no colour is set: the first hidden
            // entity throws, and neither transaction commits.
            using (var driver = new ModalDriver().On<MainForm>(f =>
            {
                F<CheckBox>(f, "checkBoxColor").Checked = true;
                F<Button>(f, "buttonColor").PerformClick();      // answers "" (cancel)
                F<Button>(f, "buttonProcess").PerformClick();
            }))
            {
                // The empty input line is the answer the colour prompt receives, and it cancels
                // that prompt; the failure is reported as a single message.
                Run(driver, "NETLOAD " + Plugin, "OPEN " + drawing, "DeCloak", "", "SAVE");
                Assert.Single(driver.Messages);
                Assert.StartsWith("Processing not complete: ", driver.Messages[0]);
            }
            Assert.Equal(new[] { true, false, false }, Entities(drawing).Select(x => x.Visible));
        }
    }
}

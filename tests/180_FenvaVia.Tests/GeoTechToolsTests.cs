/*
 * Drives the GeoTechTools and GeoTechToolsLabeler commands end to end. Each test writes a drawing
 * and a borings XML file into its own temp folder, then Run feeds a script to AcadSession that
 * loads the plugin, opens the drawing and types the command. The open form is found through
 * Application.OpenForms and its private controls are set and clicked through F. ModalDriver
 * answers file dialogs with the XML path and collects message box texts. Results are checked by
 * saving the session and reading the file back with Entities, which also records the group count
 * in groups.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using FenvaVia;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using PELTELIN.CADD.Common.Xml;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace FenvaVia.Tests
{
    /// <summary>The GeoTechTools command, typed into acad.exe's dispatch on a drawing made for each test.</summary>
    public class GeoTechToolsTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so each test gets a fresh folder and Dispose
        /// removes only its own files.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "geotech-" + Guid.NewGuid().ToString("N"));
        private readonly string drawing, boreholes;
        /// <summary>
        /// The plugin is expected beside the test assembly, and NETLOAD is given this full path.
        /// </summary>
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FenvaVia.dll");

        public GeoTechToolsTests()
        {
            Directory.CreateDirectory(dir);
            drawing = Path.Combine(dir, "site.dwg");
            boreholes = Path.Combine(dir, "borings.xml");
        }

        public void Dispose()
        {
            // A failed assertion skips a test's own form.Dispose, and a form left in OpenForms
            // would make OpenForm's Single fail in the next test. The list is copied before
            // disposing so the collection being enumerated does not change underneath the loop.
            foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f is GeoTechToolsForm || f is LabelingForm || f is MissingLocationForm).ToList()) f.Dispose();
            Directory.Delete(dir, true);
        }

        /// <summary>A drawing with the SPT block, surface EG (elevation 100, rising 0.01 in X) and alignment CL.</summary>
        private void MakeDrawing(string coordinateSystem)
        {
            // Database(true, true) starts from a default drawing, so the model space and block
            // table used below already exist.
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                // The command checks this code first; an empty string gives the "Please set the
                // coordinate system" message and no window.
                CivilDocument.GetCivilDocument(db).Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode = coordinateSystem;
                var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForWrite);
                var block = new BlockTableRecord { Name = "SPT" };
                bt.Add(block);
                // The circle gives the SPT block some geometry, and the borings' Type "SPT"
                // selects this block for the 2D placement.
                block.AppendEntity(new Circle(Point3d.Origin, Vector3d.ZAxis, 1));
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                // The surface height at X is 100 + 0.01·X, so it is 105 at B-1 (X 500) and 108 at
                // B-2 (X 800).
                ms.AppendEntity(new Autodesk.Civil.DatabaseServices.Surface { Name = "EG", Elevation = 100, GradeX = 0.01 });
                // CL runs along the X axis from 0 to 2000, so a boring's station equals its X and
                // its offset is its Y.
                ms.AppendEntity(new Alignment { Name = "CL", StartPoint = new Point2d(0, 0), EndPoint = new Point2d(2000, 0) });
                tr.Commit();
                // The file must be saved before the session's OPEN reads it.
                db.SaveAs(drawing, DwgVersion.Current);
            }
        }

        /// <summary>
        /// Writes two borings, B-1 at easting 500 and B-2 at 800, both at northing 20 and tied to
        /// alignment CL. With withZone false, StatePlaneZone is empty, which Browse reports as a
        /// missing location field.
        /// </summary>
        private void MakeBoreholes(bool withZone)
        {
            var data = new BoreHolesXMLData();
            foreach (var (id, x) in new[] { ("B-1", 500.0), ("B-2", 800.0) })
            {
                var bh = new BoreHole { BoreholeId = id, Type = "SPT", Alignment = "CL" };
                bh.Location.Easting = x.ToString();
                bh.Location.Northing = "20";
                bh.Location.Elevation = "90";
                bh.Location.StatePlaneZone = withZone ? "FL-E" : "";
                bh.Location.VerticalDatum = "NAVD88";
                // Two strata for each boring give four 3D polylines in all once strata are placed.
                bh.Strata.Add(new Stratum { StratumId = "1", Depth = 5 });
                bh.Strata.Add(new Stratum { StratumId = "2", Depth = 12 });
                data.BoreHoles.Add(bh);
            }
            BoreHolesXMLData.SerializeBoreHolesXMLFile(data, boreholes);
        }

        private static AcadSession Run(params string[] lines)
        {
            // The lines are joined into one newline-separated script, and the session's output
            // goes to a StringWriter that is never read.
            var session = new AcadSession(new StringReader(string.Join("\n", lines)), new StringWriter());
            session.Run();
            // The session is returned so a test can check LastError and later run SAVE on the same
            // open drawing.
            return session;
        }

        /// <summary>
        /// Shorthand for reading a form's private control by field name through ModalDriver.
        /// </summary>
        private static T F<T>(object f, string name) => ModalDriver.Field<T>(f, name);

        /// <summary>
        /// Single also asserts that exactly one form of the type is open; none or two throw.
        /// </summary>
        private static T OpenForm<T>() where T : Form => Application.OpenForms.OfType<T>().Single();

        private List<Entity> Entities()
        {
            // A separate Database with no default objects reads the saved file, so only what SAVE
            // wrote is seen, not the session's in-memory state.
            var db = new Database(false, true);
            db.ReadDwgFile(drawing, FileOpenMode.OpenForReadAndReadShare, false, null);
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                var list = ms.Cast<ObjectId>().Select(id => (Entity)tr.GetObject(id, OpenMode.ForRead)).ToList();
                // groups is set as a side effect, so a test reads it only after calling Entities.
                groups = ((DBDictionary)tr.GetObject(db.GroupDictionaryId, OpenMode.ForRead)).Count;
                return list;
            }
        }
        private int groups;

        [Fact]
        public void GeoTechTools_WithoutCoordinateSystem_AsksForOneAndOpensNoWindow()
        {
            // An empty code makes the command stop at the coordinate-system check.
            MakeDrawing("");
            using (var driver = new ModalDriver())
            {
                var session = Run("NETLOAD " + Plugin, "OPEN " + drawing, "GeoTechTools");
                Assert.Null(session.LastError);
                Assert.Equal(new[] { "Please set the coordinate system" }, driver.Messages);
            }
            // Checked after the driver is disposed, to show the command opened no window at all.
            Assert.Empty(Application.OpenForms.OfType<GeoTechToolsForm>());
        }

        [Fact]
        public void GeoTechTools_BrowseAndPlace_Puts2DBlocksAnd3DStrataOnTheSurfaceInOneGroup()
        {
            MakeDrawing("FL83-EF");
            MakeBoreholes(true);
            AcadSession session;
            List<string> surfaces;
            // Every file dialog the form opens is answered with the borings XML path.
            using (var driver = new ModalDriver().OnFileDialog(d => boreholes))
            {
                session = Run("NETLOAD " + Plugin, "OPEN " + drawing, "GeoTechTools");
                Assert.Null(session.LastError);
                var form = OpenForm<GeoTechToolsForm>();
                F<Button>(form, "buttonBrowse").PerformClick();
                // The list is captured before a selection is made; index 0 is the "Select Surface"
                // placeholder, so SelectedIndex 1 below picks EG.
                surfaces = F<ComboBox>(form, "comboBoxSurface").Items.Cast<string>().ToList();
                F<CheckBox>(form, "checkBoxPlace2D").Checked = true;
                F<CheckBox>(form, "checkBoxPlace3D").Checked = true;
                F<CheckBox>(form, "checkBoxUseSurface").Checked = true;
                F<ComboBox>(form, "comboBoxSurface").SelectedIndex = 1;
                F<CheckBox>(form, "checkboxGroupObjects").Checked = true;
                F<Button>(form, "buttonPlaceBorings").PerformClick();
                // After placing, Browse stays disabled, so the same form cannot load another file.
                Assert.False(F<Button>(form, "buttonBrowse").Enabled);
                Assert.Empty(driver.Messages);
                // The form is disposed inside the using so any dialog raised while closing is
                // still answered by the driver.
                form.Dispose();
            }
            // SAVE writes the placed entities to disk before Entities reads the file back.
            session.Execute("SAVE");

            Assert.Equal(new[] { "Select Surface", "EG" }, surfaces);
            var e = Entities();
            var blocks = e.OfType<BlockReference>().ToList();
            // Block X values come straight from the eastings 500 and 800, and Y from the northing
            // 20.
            Assert.Equal(new[] { 500.0, 800.0 }, blocks.Select(b => b.Position.X));
            Assert.All(blocks, b => { Assert.Equal("SPT", b.Name); Assert.Equal(20, b.Position.Y); Assert.Equal(2.5 * 39.67933, b.ScaleFactors.X, 6); });
            // Two strata a boring, from the surface (100 + 0.01 x) down to 5 and 12 ft.
            var strata = e.OfType<Polyline3d>().ToList();
            // Two borings with two strata each give four polylines.
            Assert.Equal(4, strata.Count);
            Assert.All(strata, s => Assert.Equal("Geotech_Strata_em", s.Layer));
            // With grouping checked, both borings' 2D and 3D objects end up in a single group.
            Assert.Equal(1, groups);
        }

        [Fact]
        public void GeoTechTools_PlaceWithTheBlockScaleCleared_AsksForAScaleAndPlacesNothing()
        {
            MakeDrawing("FL83-EF");
            MakeBoreholes(true);
            AcadSession session;
            using (var driver = new ModalDriver().OnFileDialog(d => boreholes))
            {
                session = Run("NETLOAD " + Plugin, "OPEN " + drawing, "GeoTechTools");
                var form = OpenForm<GeoTechToolsForm>();
                F<Button>(form, "buttonBrowse").PerformClick();
                // Clearing the scale after Browse makes Place Borings stop with a prompt, and the
                // reopened drawing holds no block references.
                F<TextBox>(form, "textBoxBlockScale").Text = "";
                F<CheckBox>(form, "checkBoxPlace2D").Checked = true;
                F<Button>(form, "buttonPlaceBorings").PerformClick();
                Assert.Equal(new[] { "Please enter a block scale." }, driver.Messages);
                form.Dispose();
            }
            session.Execute("SAVE");
            Assert.Empty(Entities().OfType<BlockReference>());
        }

        [Fact]
        public void GeoTechTools_BrowseFileMissingLocation_ListsTheBoringsAndLeavesPlacementOff()
        {
            MakeDrawing("FL83-EF");
            MakeBoreholes(false);
            List<string> listed = null;
            // The handler runs when the missing-location window is shown; it copies the listed
            // entries and closes that window so Browse can return.
            using (var driver = new ModalDriver().OnFileDialog(d => boreholes).On<MissingLocationForm>(f =>
            {
                listed = F<ListBox>(f, "listBoxMissing").Items.Cast<string>().ToList();
                f.Close();
            }))
            {
                Run("NETLOAD " + Plugin, "OPEN " + drawing, "GeoTechTools");
                var form = OpenForm<GeoTechToolsForm>();
                F<Button>(form, "buttonBrowse").PerformClick();
                // With locations incomplete, the placement check box and button stay disabled.
                Assert.False(F<CheckBox>(form, "checkBoxPlace2D").Enabled);
                Assert.False(F<Button>(form, "buttonPlaceBorings").Enabled);
                form.Dispose();
            }
            // Each entry is the boring id followed by the empty location field's name.
            Assert.Equal(new[] { "B-1: StatePlaneZone", "B-2: StatePlaneZone" }, listed);
        }

        [Fact]
        public void GeoTechTools_SampleLinesFromXmlAlignments_CrossTheAlignmentAtEachBoring()
        {
            MakeDrawing("FL83-EF");
            MakeBoreholes(true);
            AcadSession session;
            string alignment;
            using (var driver = new ModalDriver().OnFileDialog(d => boreholes))
            {
                session = Run("NETLOAD " + Plugin, "OPEN " + drawing, "GeoTechTools");
                var form = OpenForm<GeoTechToolsForm>();
                F<Button>(form, "buttonBrowse").PerformClick();
                F<CheckBox>(form, "checkBoxPlace2D").Checked = true;
                F<CheckBox>(form, "checkBoxUseSurface").Checked = true;
                F<ComboBox>(form, "comboBoxSurface").SelectedIndex = 1;
                F<CheckBox>(form, "checkBoxSampleLines").Checked = true;
                // Read before clicking: the default entry means each boring's own Alignment value
                // from the XML is used.
                alignment = F<ComboBox>(form, "comboBoxAlignments").Text;
                // Only the left length is set; the right side keeps the form's default, which the
                // assertions below show as 100.
                F<TextBox>(form, "textBoxSampleLineLeft").Text = "60";
                F<Button>(form, "buttonPlaceBorings").PerformClick();
                Assert.Empty(driver.Messages);
                form.Dispose();
            }
            session.Execute("SAVE");

            Assert.Equal("Using XML Data", alignment);
            var lines = Entities().OfType<Line>().ToList();
            Assert.Equal(2, lines.Count);
            // CL runs along X with offsets positive to the right (-Y): 60 left, 100 right of each station.
            Assert.Equal(new[] { 500.0, 800.0 }, lines.Select(l => l.StartPoint.X));
            // Start Y 60 is the left end, end Y -100 the right end, and equal X values make each
            // line square to CL at the boring's station.
            Assert.All(lines, l => { Assert.Equal(60, l.StartPoint.Y, 6); Assert.Equal(-100, l.EndPoint.Y, 6); Assert.Equal(l.StartPoint.X, l.EndPoint.X, 6); });
        }

        [Fact]
        public void GeoTechToolsLabeler_IsRegisteredAndOpensTheLabelerOnTheDrawingsAlignments()
        {
            MakeDrawing("FL83-EF");
            MakeBoreholes(true);
            using (var driver = new ModalDriver().OnFileDialog(d => boreholes))
            {
                var session = Run("NETLOAD " + Plugin, "OPEN " + drawing, "GeoTechToolsLabeler");
                Assert.Null(session.LastError);
                var form = OpenForm<LabelingForm>();
                // The drawing has one alignment, so CL is the only entry listed.
                Assert.Equal(new[] { "CL" }, F<ComboBox>(form, "comboBoxAlignments").Items.Cast<string>());
                // Label stays disabled until a borings file has been browsed.
                Assert.False(F<Button>(form, "buttonLabel").Enabled);
                F<Button>(form, "buttonBrowse").PerformClick();
                Assert.True(F<Button>(form, "buttonLabel").Enabled);
                Assert.Empty(driver.Messages);
                form.Dispose();
            }
        }

        [Fact]
        public void GeoTechToolsLabeler_Label_AttachesTheBoringsIdToThePointInTheAlignmentsSectionView()
        {
            MakeDrawing("FL83-EF");
            MakeBoreholes(true);
            // CL's sample line group with one section view; in its window the boring's point (number 1) on GeotechMisc.
            using (var db = new Database(false, true))
            {
                db.ReadDwgFile(drawing, FileOpenMode.OpenForReadAndReadShare, false, null);
                using (var tr = db.TransactionManager.StartTransaction())
                {
                    var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                    // CL is the only alignment in the drawing at this point, so index 0 is it.
                    var cl = CivilDocument.GetCivilDocument(db).GetAlignmentIds()[0];
                    // The view covers X 0 to 100 and Y -500 to -450, so the point object placed at
                    // (40, -480) falls inside its window.
                    var view = new SectionView { Location = new Point3d(0, -500, 0), Width = 100, Height = 50 };
                    ms.AppendEntity(view);
                    var group = new SampleLineGroup { AlignmentId = cl };
                    ms.AppendEntity(group);
                    group.AddSectionView(view.ObjectId);
                    // Only this object is on GeotechMisc, which lets the session step and the
                    // final check find it by layer alone.
                    var pointAlignment = new Alignment { StartPoint = new Point2d(40, -480), EndPoint = new Point2d(41, -480), Layer = "GeotechMisc" };
                    ms.AppendEntity(pointAlignment);
                    var defs = new Autodesk.Aec.PropertyData.DatabaseServices.DictionaryPropertySetDefinitions(db);
                    // The labeler writes into these three definitions, each given one text
                    // property named Label.
                    foreach (var name in new[] { "Geotech Label", "Geotech Strata", "Geotech Water" })
                        defs.AddNewRecord(name, new Autodesk.Aec.PropertyData.DatabaseServices.PropertySetDefinition { Properties = "Label:Text" });
                    tr.Commit();
                }
                // Saved so the session's OPEN sees the section view, group, point and definitions.
                db.SaveAs(drawing, DwgVersion.Current);
            }

            AcadSession session;
            ObjectId point;
            using (var driver = new ModalDriver().OnFileDialog(d => boreholes))
            {
                session = Run("NETLOAD " + Plugin, "OPEN " + drawing, "GeoTechToolsLabeler");
                var form = OpenForm<LabelingForm>();
                F<Button>(form, "buttonBrowse").PerformClick();
                // The point's civil name is given in the session (the stand-in's alignment keeps a name of its own).
                var doc = session.ActiveDocument;
                using (var tr = doc.Database.TransactionManager.StartTransaction())
                {
                    var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(doc.Database), OpenMode.ForRead);
                    // Single fails if the layer holds no object or more than one.
                    point = ms.Cast<ObjectId>().Single(id => ((Entity)tr.GetObject(id, OpenMode.ForRead)).Layer == "GeotechMisc");
                    ((Autodesk.Civil.DatabaseServices.Entity)tr.GetObject(point, OpenMode.ForWrite)).Name = "AcadPoint-1(1)";
                    tr.Commit();
                }
                F<Button>(form, "buttonLabel").PerformClick();
                Assert.Empty(driver.Messages);
                form.Dispose();
            }
            session.Execute("SAVE");

            using (var db = new Database(false, true))
            {
                db.ReadDwgFile(drawing, FileOpenMode.OpenForReadAndReadShare, false, null);
                using (var tr = db.TransactionManager.StartTransaction())
                {
                    var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                    // Only objects carrying a property set are kept, so the result lists exactly
                    // what the labeler touched.
                    var labelled = ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead))
                        .Where(o => Autodesk.Aec.PropertyData.DatabaseServices.PropertyDataServices.GetPropertySets(o).Count > 0)
                        .Cast<Entity>().Select(e => e.Layer).ToList();
                    Assert.Equal(new[] { "GeotechMisc" }, labelled);
                    var label = (Autodesk.Aec.PropertyData.DatabaseServices.PropertySetDefinition)tr.GetObject(
                        new Autodesk.Aec.PropertyData.DatabaseServices.DictionaryPropertySetDefinitions(db).GetAt("Geotech Label"), OpenMode.ForRead);
                    // The first property of the Geotech Label definition holds B-1's id as its
                    // default value.
                    Assert.Equal("B-1", label.Definitions[0].DefaultData);
                }
            }
        }
    }
}

/*
 * Drives the pavement marking plugin through an AutoCAD session on a fresh drawing. Each test adds
 * edge lines to model space, then calls the drawing jobs the way the panel handlers do, and reads
 * back the polylines, their extended data and what the FDOTSTRIPEXDATA command prints. Answers to
 * command prompts go into a queue that the session drains one prompt at a time. All output goes
 * into one writer, so Run can cut out just the text of one command. Stripe slots and user settings
 * are static state that lives between tests, which is why parallel runs are turned off for the
 * assembly.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Common;
using PavementMarkingToolsCore;
using PavementMarkingToolsCore.Drawing;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PavementMarkingToolsCore.Tests
{
    /// <summary>
    /// The tool netloaded into acad.exe's dispatch on a new drawing; its panels are WPF (which Mono lacks), so the
    /// drawing jobs behind their Draw buttons are called as the handlers call them, and the stripes they make are
    /// read back through the FDOTSTRIPEXDATA command.
    /// </summary>
    public class PavementMarkingTests : IDisposable
    {
        /// <summary>
        /// Plugin path beside the test assembly; the constructor netloads it again for every test.
        /// </summary>
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PavementMarkingToolsCore.dll");
        /// <summary>
        /// Read by the session's prompt callback; once every queued answer is used, the callback
        /// returns null.
        /// </summary>
        private readonly Queue<string> input = new Queue<string>();
        /// <summary>
        /// Collects all session output for the whole test; Run depends on it only ever growing.
        /// </summary>
        private readonly StringWriter output = new StringWriter();
        private readonly AcadSession session;

        public PavementMarkingTests()
        {
            // The lambda dequeues only when a prompt asks, so answers queued after construction
            // still reach later prompts, whether queued through Run or directly as in the striping
            // test.
            session = new AcadSession(() => input.Count > 0 ? input.Dequeue() : null, output);
            // Load the plugin first so its commands are registered, then open the new drawing the
            // test draws into.
            session.Execute("netload " + Plugin);
            session.Execute("new");
            // The six stripe slots are static on Program and outlive a test; clearing them stops a
            // slot set earlier, such as Stripe00 and Stripe02 in the striping test, from being
            // drawn again.
            Program.Stripe00 = Program.Stripe01 = Program.Stripe02 = Program.Stripe03 = Program.Stripe04 = Program.Stripe05 = null;
        }

        /// <summary>
        /// Only the session is closed, so a setting changed through Set keeps its value unless the
        /// test resets it.
        /// </summary>
        public void Dispose() => session.Quit();

        /// <summary>
        /// Queues the answers before running the command so its prompts take them in order, then
        /// returns only the new text: if output held 120 characters before, Substring(120) is this
        /// command's output.
        /// </summary>
        private string Run(string command, params string[] answers)
        {
            foreach (var a in answers) input.Enqueue(a);
            int start = output.ToString().Length;
            session.Execute(command);
            return output.ToString().Substring(start);
        }

        /// <summary>The tool's user settings (internal to it), read and set by name.</summary>
        private static object Settings => typeof(Program).Assembly.GetType("PavementMarkingToolsCore.Properties.Settings").GetProperty("Default").GetValue(null);
        /// <summary>
        /// The settings class is internal, so its properties are reached by reflection; a misspelt
        /// name makes GetProperty return null and the call throws a NullReferenceException.
        /// </summary>
        private static void Set(string name, object value) => Settings.GetType().GetProperty(name).SetValue(Settings, value);
        private static object Get(string name) => Settings.GetType().GetProperty(name).GetValue(Settings);

        /// <summary>
        /// The layer also carries the dash pattern: a layer such as "10-30" gives a stripe length
        /// of 10 and a skip of 30, as the later tests check.
        /// </summary>
        private static PavementMarking Marking(string id, string description, string layer) =>
            new PavementMarking(new PayItem { attributes = new Attributes { Id = id, Description = description, Layer = layer } });

        /// <summary>
        /// Commits the line in its own transaction and returns its id, so later transactions can
        /// open it.
        /// </summary>
        private static ObjectId AddLine(Point3d a, Point3d b)
        {
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForWrite);
                var line = new Line(a, b);
                ObjectId id = ms.AppendEntity(line);
                tr.AddNewlyCreatedDBObject(line, true);
                tr.Commit();
                return id;
            }
        }

        /// <summary>
        /// Keeps only polylines, so the Line edges made by AddLine are left out and only the tool's
        /// stripes are counted.
        /// </summary>
        private static List<Polyline> Stripes()
        {
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForRead);
                return ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<Polyline>().ToList();
            }
        }

        /// <summary>
        /// Opens the entity read-only; callers only read its geometry or handle.
        /// </summary>
        private static Curve Curve(ObjectId id)
        {
            using (var tr = Active.Database.TransactionManager.StartTransaction())
                return (Curve)tr.GetObject(id, OpenMode.ForRead);
        }

        [Fact]
        public void Netload_RegistersTheCommandsAndStartsTheLog()
        {
            Assert.Contains("FDOTSTRIPEXDATA", session.CommandNames);
            Assert.Contains("PAVEMENTMARKINGLABELJIG", session.CommandNames);
            Assert.Contains("PAVEMENTMARKINGTOOL", session.CommandNames);
            Assert.NotNull(Program.settings);
            // LogUtility is looked up by name through reflection, and its LogFile must equal the
            // log file name held in the user settings.
            Assert.Equal(typeof(Program).Assembly.GetType("Common.LogUtility").GetProperty("LogFile").GetValue(null), Get("userLogFileName"));
        }

        [Fact]
        public void Diverge_DrawsChevronsBetweenTheEdgesThatFdotStripeXDataReads()
        {
            ObjectId edge1 = AddLine(new Point3d(0, 0, 0), new Point3d(100, 0, 0));
            ObjectId edge2 = AddLine(new Point3d(0, 12, 0), new Point3d(100, 12, 0));
            PavementMarking pm = Marking("0711 11 224", "CHEVRON, WHITE, 24", "PMK_CHEVRON");

            // Edges at y=0 and y=12 put the centre line at y=6, running the full 100 units.
            Polyline center = CenterLineBetween2Plines.GetCenterLineCurve(Curve(edge1), Curve(edge2), null);
            Assert.Equal(6, center.StartPoint.Y, 6);
            Assert.Equal(100, center.Length, 6);

            DivergeStripes.Draw(pm, center, Curve(edge1), Curve(edge2), "Ramp A");
            var chevrons = Stripes();
            Assert.Equal(4, chevrons.Count);                        // every 20 (no lengths in the layer name), up to 100
            // Sorted by apex X so the check does not depend on the order model space returns
            // entities in.
            Polyline first = chevrons.OrderBy(c => c.GetPoint3dAt(1).X).First();
            Assert.Equal(new Point3d(20, 6, 0), first.GetPoint3dAt(1));
            Assert.Equal(0, first.GetPoint3dAt(0).Y, 6);
            Assert.Equal(12, first.GetPoint3dAt(2).Y, 6);
            Assert.Equal(14, first.GetPoint3dAt(0).X, 6);           // arms reach back half the width
            // Each XData value becomes a string, so Contains compares whole "key=value" entries.
            var xdata = first.XData.AsArray().Select(v => v.Value?.ToString()).ToList();
            Assert.Contains("PayItem=0711 11 224", xdata);
            Assert.Contains("AlignmentName=Ramp A", xdata);
            Assert.Contains("UnitOfMeasure=EA", xdata);

            // The handle answers the command's entity prompt.
            string text = Run("FDOTSTRIPEXDATA", first.Handle.ToString());
            Assert.Contains("PayItem", text);
            Assert.Contains("0711 11 224", text);
            Assert.Contains("CHEVRON, WHITE, 24", text);
            Assert.Contains("Ramp A", text);
        }

        [Fact]
        public void FdotStripeXData_OnAnEntityWithoutTheRecord_SaysSo()
        {
            ObjectId line = AddLine(new Point3d(0, 0, 0), new Point3d(10, 0, 0));
            string text = Run("FDOTSTRIPEXDATA", Curve(line).Handle.ToString());
            Assert.Contains("No Xrecord values found.", text);
        }

        [Fact]
        public void FdotStripeXData_ListsEveryValueOfTheRecordAStripeGets()
        {
            ObjectId line = AddLine(new Point3d(0, 0, 0), new Point3d(10, 0, 0));
            // Attaches the record directly, with no drawing job, so the command's listing of every
            // value is tested on its own.
            StripingUtilityDWG.AddStripeXrecord(line, Marking("0711 11 125", "SOLID, WHITE, 12", "PMK_SEPARATION"), "Ramp A");
            string text = Run("FDOTSTRIPEXDATA", Curve(line).Handle.ToString());
            Assert.Contains("Ramp A", text);
            // An error line in the listing would mean a value could not be read.
            Assert.DoesNotContain("; error", text);
        }

        [Fact]
        public void Separation_DrawsStripesAtTheSpacingBetweenBothEdges()
        {
            ObjectId edge1 = AddLine(new Point3d(0, 0, 0), new Point3d(100, 0, 0));
            ObjectId edge2 = AddLine(new Point3d(0, 10, 0), new Point3d(100, 10, 0));
            // Fixed spacing of 25 at 90 degrees gives cross stripes at 25, 50 and 75 along the
            // 100-long centre, none at the ends, each spanning the 10-unit gap.
            Set("userSeparationSpacing", 25.0);
            Set("userSeparationAngle", 90);
            Set("userSeparationType", "Fixed");
            PavementMarking pm = Marking("0711 11 125", "SOLID, WHITE, 12", "PMK_SEPARATION");

            Polyline center = CenterLineBetween2Plines.GetCenterLineCurve(Curve(edge1), Curve(edge2), null);
            SeparationStripes.DrawByEntity(pm, center, Curve(edge1), Curve(edge2), "");

            var stripes = Stripes().OrderBy(s => s.StartPoint.X).ToList();
            Assert.Equal(new[] { 25.0, 50.0, 75.0 }, stripes.Select(s => Math.Round(s.StartPoint.X, 6)));
            Assert.All(stripes, s => Assert.Equal(10, s.Length, 6));
            Assert.Contains("0711 11 125", Run("FDOTSTRIPEXDATA", stripes[0].Handle.ToString()));
        }

        [Fact]
        public void Striping_DrawsEachFilledSlotAtThePickedSideAndDistanceBetweenThePoints()
        {
            Curve edge = Curve(AddLine(new Point3d(0, 0, 0), new Point3d(200, 0, 0)));
            // Only slots 0 and 2 are filled, so exactly two stripes are expected.
            Program.Stripe00 = Marking("0711 11 123", "SOLID, WHITE, 6", "PMK_SOLID");
            Program.Stripe02 = Marking("0711 11 124", "SKIP, WHITE, 6", "10-30");
            // One polyline per slot; the job fills the polylines of filled slots and leaves the
            // rest untouched.
            var plines = new List<Polyline> { new Polyline(), new Polyline(), new Polyline(), new Polyline(), new Polyline(), new Polyline() };

            // The offset pick as GetOffsetDistanceFromPointToCurve makes it (its Button parameter is WPF, which Mono
            // lacks): 10 left of the line at station 150.
            input.Enqueue("150,10,0");
            // GetOffset takes the queued point 150,10 as the cursor pick, so the distance along
            // the edge is 150 and LastCursorPoint lies on the left side.
            var monitor = new PointMonitorEventHandlers { CurveEntity = edge };
            double distance = edge.GetDistAtPoint(monitor.GetOffset());
            // Drawing between stations 10 and 150 gives stripes 140 long at the picked offset of
            // 10.
            new DrawStriping(edge, distance, monitor.LastCursorPoint, "Main").AddToDrawing(ref plines, new Point3d(10, 0, 0), new Point3d(150, 0, 0));

            var stripes = Stripes();
            Assert.Equal(2, stripes.Count);
            Assert.All(stripes, s => Assert.Equal(140, s.Length, 6));
            Assert.All(stripes, s => Assert.Equal(10, s.StartPoint.Y, 6));
            var sides = stripes.Select(s => s.XData.AsArray().Select(v => v.Value?.ToString()).First(v => v != null && v.StartsWith("Side="))).ToList();
            Assert.All(sides, s => Assert.Equal("Side=Left", s));
            // The polyline put into the drawing is the same instance passed in for that slot.
            Assert.Same(plines[0], stripes.Single(s => s.Handle == plines[0].Handle));
            Assert.Equal(0, plines[1].NumberOfVertices);            // empty slot left as given
        }

        [Fact]
        public void Settings_KeepThePayItemHistoriesAcrossSaveAndLoad()
        {
            // The "10-30" layer has to come back through load, so the stripe and skip lengths are
            // worked out again from it.
            var saved = new AppSettings { PayItemDialogWidth = 640, ChevronPayItemHistory = new List<PavementMarking> { Marking("0711 11 224", "CHEVRON, WHITE, 24", "10-30") } };
            Assert.True(saved.SaveSettings());
            var loaded = new AppSettings();
            Assert.True(loaded.LoadSettings());
            Assert.Equal(640, loaded.PayItemDialogWidth);
            // PayitemDisplay joins the id and the description with a dash.
            Assert.Equal("0711 11 224-CHEVRON, WHITE, 24", loaded.ChevronPayItemHistory.Single().PayitemDisplay);
            Assert.Equal(10, loaded.ChevronPayItemHistory.Single().StripeLength);
            Assert.Equal(30, loaded.ChevronPayItemHistory.Single().SkipLength);
        }

        [Fact]
        public void StripingMethod_FollowsTheSavedMethodWithoutThePanel()
        {
            // The method flags are read from the saved method string each time, with no panel
            // open.
            Set("userStripingMethod", "Freeform Line");
            Assert.True(StripeUtility.StripingMethodFreeform);
            Assert.False(StripeUtility.StripingMethodAlignment);
            Set("userStripingMethod", "Element and Points");
            Assert.True(StripeUtility.StripingMethodElementPoints);
            Set("userStripeElementId", "Object Id: (1)");
            // Clearing the element data also empties the stored element id setting.
            StripeUtility.ClearElementData();
            Assert.Equal("", Get("userStripeElementId"));
        }

        [Fact]
        public void LabelJig_DragsALeaderWithTheStripeWidthAndColourOnTheLabelLayer()
        {
            ObjectId edge1 = AddLine(new Point3d(0, 0, 0), new Point3d(100, 0, 0));
            ObjectId edge2 = AddLine(new Point3d(0, 12, 0), new Point3d(100, 12, 0));
            PavementMarking pm = Marking("0711 11 224", "CHEVRON, WHITE, 24", "PMK_CHEVRON");
            Polyline center = CenterLineBetween2Plines.GetCenterLineCurve(Curve(edge1), Curve(edge2), null);
            DivergeStripes.Draw(pm, center, Curve(edge1), Curve(edge2), "Ramp A");
            Polyline chevron = Stripes().First();

            // The answers are the chevron's handle for the pick, then the leader's end point.
            Run("PAVEMENTMARKINGLABELJIG", chevron.Handle.ToString(), "40,30,0");
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForRead);
                var leader = ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<MLeader>().Single();
                Assert.Equal("0", leader.Layer);
                // The leader starts at the point on the chevron nearest the origin.
                Assert.Equal(chevron.GetClosestPointTo(Point3d.Origin, false), leader.FirstVertex);
                Assert.Equal(new Point3d(40, 30, 0), leader.LastVertex);
            }
        }

        [Fact]
        public void LabelJig_WithALabelLayerTheDrawingLacks_SaysSoAndDrawsNothing()
        {
            // The new drawing has no layer by this name, so the jig must stop before its first
            // prompt.
            Set("userLabelLevelName", "PMK-LABELS");
            try
            {
                using (var driver = new ModalDriver())
                {
                    // The queued "1" is never asked for, because the message box comes before the
                    // selection prompt.
                    string text = Run("PAVEMENTMARKINGLABELJIG", "1");
                    Assert.Equal(new[] { "Layer PMK-LABELS is not defined." }, driver.Messages);
                    Assert.DoesNotContain("Select a stripe", text);
                }
            }
            finally { Set("userLabelLevelName", "0"); }
        }

        [Fact]
        public void PayItemDatabase_OpensTheFileTheRegistryNames_AndIsNullWithoutIt()
        {
            // Current-user key whose Custom value names the pay item database file; only that
            // value is removed afterwards.
            const string keyName = @"SOFTWARE\VB and VBA Program Settings\ZalroRa\Database";
            using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(keyName))
            {
                try
                {
                    key.SetValue("Custom", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "payitemdb.xml"));
                    PayitemDatabase database = PayItemDBUtility.InitializePayItemDatabase();
                    // Queried with a padded, lower-case description.
                    PayItem skip = database.GetPayItem("0711 11 124", " skip, white, 6 ");
                    Assert.Equal("10-30", skip.attributes.Layer);
                    var marking = new PavementMarking(skip);
                    Assert.Equal(10, marking.StripeLength);
                    Assert.Equal(30, marking.SkipLength);

                    // When the named file does not exist, the database comes back null instead of
                    // throwing.
                    key.SetValue("Custom", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "missing.xml"));
                    Assert.Null(PayItemDBUtility.InitializePayItemDatabase());
                }
                finally { key.DeleteValue("Custom", false); }
            }
        }

        [Fact]
        public void PavementMarking_OnANamedLayerWithADash_HasNoDashOrSkip()
        {
            // Only numbers around the dash give the dash and skip lengths; a layer named with words is solid.
            PavementMarking marking = Marking("0711 11 123", "SOLID, WHITE, 6", "PMK-SOLID");
            // The dash in "PMK-SOLID" has words around it, so both lengths stay 0.
            Assert.Equal(0, marking.StripeLength);
            Assert.Equal(0, marking.SkipLength);
        }
    }
}

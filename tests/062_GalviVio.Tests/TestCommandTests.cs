/*
 * Runs the plugin's commands in an AcadSession fed a script. Each case gets a fresh drawing with
 * an alignment, a line and a 3D polyline, saved to its own temporary folder, and the entities'
 * handles are typed at the commands' selection prompts. The script always starts with NETLOAD of
 * GalviVio.dll from the base folder and OPEN of that drawing. The assertions read the session's
 * console output and LastError. Parallel runs are turned off for the whole assembly.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Xunit;
using Alignment = Autodesk.Civil.DatabaseServices.Alignment;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GalviVio.Tests
{
    /// <summary>062's commands (TestCommandMethods) typed into acad.exe's dispatch on a drawing made for each test.</summary>
    public class TestCommandTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "galvivio-" + Guid.NewGuid().ToString("N"));
        private readonly string drawing;
        /// <summary>
        /// Maps each key to its entity's handle as a hex string; Add fills it while the drawing is
        /// built.
        /// </summary>
        private readonly Dictionary<string, string> handles = new Dictionary<string, string>();
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalviVio.dll");

        public TestCommandTests()
        {
            Directory.CreateDirectory(dir);
            drawing = Path.Combine(dir, "commands.dwg");
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                Add("alignment", ms, new Alignment { Name = "CL", StartPoint = new Point2d(0, 0), EndPoint = new Point2d(1000, 0) });
                Add("line", ms, new Line(new Point3d(10, 0, 0), new Point3d(30, 0, 0)));
                var poly3d = new Polyline3d();
                Add("poly3d", ms, poly3d);
                poly3d.AppendVertex(new PolylineVertex3d { Position = new Point3d(1, 2, 3) });
                poly3d.AppendVertex(new PolylineVertex3d { Position = new Point3d(4, 5, 6) });
                tr.Commit();
                // Saved so that the session's OPEN line can load it; the in-memory database is
                // disposed afterwards.
                db.SaveAs(drawing, DwgVersion.Current);
            }
        }

        private void Add(string key, BlockTableRecord ms, Entity e) => handles[key] = ms.AppendEntity(e).Handle.ToString();

        public void Dispose() => Directory.Delete(dir, true);

        private (AcadSession session, string output) Run(params string[] lines)
        {
            var output = new StringWriter();
            // The script lines are joined with newlines, and the StringWriter collects everything
            // the session prints.
            var session = new AcadSession(new StringReader(string.Join("\n", new[] { "NETLOAD " + Plugin, "OPEN " + drawing }.Concat(lines))), output);
            session.Run();
            return (session, output.ToString());
        }

        [Fact]
        public void GetAlignment_PrintsThePickedAlignment()
        {
            // The line's handle is rejected with a re-prompt, and then the alignment is accepted.
            var (session, output) = Run("GetAlignment", handles["line"], handles["alignment"]);
            Assert.Null(session.LastError);
            Assert.Contains("Invalid selection, Please select an Alignment:", output);
            Assert.Contains("Name: CL", output);
        }

        [Fact]
        public void GetStationAndOffset_PrintsStationAndOffsetOfThePointOnThePickedAlignment()
        {
            // The point lies 150 along CL, printed as station 1+50.00, and 20 off the alignment.
            var (_, output) = Run("GetStationAndOffset", "150,-20", handles["alignment"]);
            Assert.Contains("Station: 1+50.00 - Offset: 20.0000", output);
        }

        [Fact]
        public void ListVertices_PrintsEachVertexOfA3dPolyline()
        {
            var (_, output) = Run("ListVertices", handles["poly3d"]);
            Assert.Contains(new Point3d(1, 2, 3).ToString(), output);
            Assert.Contains(new Point3d(4, 5, 6).ToString(), output);
        }

        [Fact]
        public void GetPoints_MarksTheSampledPointsOfTheSelection()
        {
            // The empty line ends the selection, and LIST then prints the drawing's entities.
            var (session, output) = Run("GetPoints", handles["line"], "", "LIST");
            Assert.Null(session.LastError);
            // A line is sampled at its two ends; each sample is marked by a magenta point.
            var listed = output.Substring(output.IndexOf("Command: LIST"));
            Assert.Equal(2, listed.Split('\n').Count(l => l.Contains(" DBPoint ") && l.Contains("color=255,0,255")));
        }
    }
}

/*
 * Builds a drawing with one alignment, two structures and two pipes, then runs a scripted host
 * session that loads the plugin and calls the LISP function with the drawing and an output XML
 * path. The tests read the XML back to check each structure's alignment, station, side and sizes
 * from extended data, and each pipe's length, diameter, end structures and shape. Another test
 * feeds size data with two markers in a row, and a last one points at a missing drawing to see
 * that no XML file appears.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PelteNia.Tests
{
    /// <summary>(PELTELINDrainage "dwg" "xml") called through acad.exe's LISP dispatch after NETLOAD.</summary>
    public class DrainageTests : IDisposable
    {
        /// <summary>
        /// A per-instance folder, removed with its contents on Dispose.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "drainage-" + Guid.NewGuid().ToString("N"));
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PelteNiaCommand.dll");

        public DrainageTests() { Directory.CreateDirectory(dir); }

        public void Dispose() => Directory.Delete(dir, true);

        /// <summary>A drawing with an alignment along X, structure S-1 left of it at station 100 with sizes in its
        /// extended data, S-2 right of it, pipe P-1 from S-1 to S-2 and pipe P-2 connected to nothing.</summary>
        private string Drawing(params TypedValue[] sizes)
        {
            string path = Path.Combine(dir, "network.dwg");
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                // The entities go into model space, so the function reads them from there.
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                var al = new Alignment { Name = "Main St", StartPoint = new Point2d(0, 0), EndPoint = new Point2d(500, 0) };
                ms.AppendEntity(al);
                var s1 = new Structure { Name = "S-1", PartSizeName = "Inlet Type C", PartDescription = "Inlet", Position = new Point3d(100, 5, 0) };
                // Group code 1001 names the application and each 1000 value is a string; the sizes
                // follow as marker, value pairs.
                s1.XData = new ResultBuffer(new[] { new TypedValue(1001, "DRAINAGE") }.Concat(sizes).ToArray());
                ms.AppendEntity(s1);
                // Each entity is appended before its ObjectId is used, here for the alignment link
                // and below for the pipes' end structures.
                s1.RefAlignmentId = al.ObjectId;
                var s2 = new Structure { Name = "S-2", PartSizeName = "Manhole", Position = new Point3d(212.5, -4, 0) };
                ms.AppendEntity(s2);
                s2.RefAlignmentId = al.ObjectId;
                ms.AppendEntity(new Pipe
                {
                    Name = "P-1", PartSizeName = "18 in RCP", StartPoint = new Point3d(100, 5, 0), EndPoint = new Point3d(112.5, 5, 0),
                    InnerDiameterOrWidth = 1.5, StartStructureId = s1.ObjectId, EndStructureId = s2.ObjectId,
                });
                // P-2 has no end structure ids and a rectangular section.
                ms.AppendEntity(new Pipe
                {
                    Name = "P-2", PartSizeName = "24x36 box", StartPoint = new Point3d(0, 0, 0), EndPoint = new Point3d(13.5, 0, 0),
                    InnerDiameterOrWidth = 3, CrossSectionalShape = SweptShapeType.Rectangular,
                });
                tr.Commit();
                db.SaveAs(path, DwgVersion.Current);
            }
            return path;
        }

        private string Run(string dwg, string xml)
        {
            var output = new StringWriter();
            // The script runs in order: NETLOAD first so the LISP function exists, then the call
            // with both paths quoted.
            var session = new AcadSession(new StringReader(string.Join("\n",
                "NETLOAD \"" + Plugin + "\"", "(PELTELINDrainage \"" + dwg + "\" \"" + xml + "\")")), output);
            session.Run();
            return output.ToString();
        }

        [Fact]
        public void Drainage_WritesStructuresAndPipesOfTheDrawing()
        {
            string xml = Path.Combine(dir, "Drainage.xml");
            string output = Run(Drawing(new TypedValue(1000, "LB"), new TypedValue(1000, "4.5"), new TypedValue(1000, "SY"),
                new TypedValue(1000, "2"), new TypedValue(1000, "CY"), new TypedValue(1000, "1.25")), xml);

            Assert.Contains("(T)", output);
            var root = XDocument.Load(xml).Root;
            var s = root.Element("Structures").Elements("Structure").ToList();
            Assert.Equal(new[] { "S-1", "S-2" }, s.Select(e => (string)e.Attribute("Name")));
            Assert.Equal("Main St", (string)s[0].Attribute("Alignment"));
            // Station 100 is written as hundreds, "+", then the rest with two decimals: "1+00.00";
            // 212.5 gives "2+12.50".
            Assert.Equal("1+00.00", (string)s[0].Attribute("Station"));
            Assert.Equal("2+12.50", (string)s[1].Attribute("Station"));
            // The alignment runs along +X, so S-1 at y 5 lies left (false) and S-2 at y -4 lies
            // right (true).
            Assert.Equal("false", (string)s[0].Attribute("Side"));   // left of the alignment
            Assert.Equal("true", (string)s[1].Attribute("Side"));
            Assert.Equal("Inlet", (string)s[0].Attribute("PartDescription"));
            Assert.Equal(new[] { "4.5", "2", "1.25" }, new[] { "LB", "SY", "CY" }.Select(a => (string)s[0].Attribute(a)));
            // S-2 has no extended data, so each size is written as "0".
            Assert.Equal("0", (string)s[1].Attribute("LB"));

            var p = root.Element("Pipes").Elements("Pipe").ToList();
            Assert.Equal(new[] { "P-1", "P-2" }, p.Select(e => (string)e.Attribute("Name")));
            Assert.Equal("12", (string)p[0].Attribute("Length"));     // 12.5 rounds to even
            Assert.Equal("14", (string)p[1].Attribute("Length"));     // 13.5 rounds to even
            // 1.5 ft times 12 gives 18.
            Assert.Equal("18", (string)p[0].Attribute("Diameter"));   // 1.5 ft inner diameter in inches
            Assert.Equal("S-1", (string)p[0].Attribute("StructureStartName"));
            Assert.Equal("S-2", (string)p[0].Attribute("StructureEndName"));
            // P-2 connects to no structure, so its start name is empty, not missing.
            Assert.Equal("", (string)p[1].Attribute("StructureStartName"));
            Assert.Equal("true", (string)p[0].Attribute("IsRound"));
            // The rectangular section makes IsRound false; P-1 keeps the default shape and is
            // round.
            Assert.Equal("false", (string)p[1].Attribute("IsRound"));
        }

        [Fact]
        public void Sizes_TwoMarkersInARowStopTheScanAndKeepWhatWasRead()
        {
            string xml = Path.Combine(dir, "Drainage.xml");
            Run(Drawing(new TypedValue(1000, "LB"), new TypedValue(1000, "3"), new TypedValue(1000, "SY"),
                new TypedValue(1000, "CY"), new TypedValue(1000, "7")), xml);

            var s1 = XDocument.Load(xml).Root.Element("Structures").Elements("Structure").First();
            // LB reads 3; SY is followed straight by the CY marker, so the scan stops there, SY
            // and CY stay 0 and the 7 is never read.
            Assert.Equal(new[] { "3", "0", "0" }, new[] { "LB", "SY", "CY" }.Select(a => (string)s1.Attribute(a)));
        }

        [Fact]
        public void Drainage_MissingDrawingWritesNoFile()
        {
            string xml = Path.Combine(dir, "Drainage.xml");
            string output = Run(Path.Combine(dir, "none.dwg"), xml);

            // On a missing drawing the session output shows an empty list in place of "(T)".
            Assert.Contains("()", output);
            Assert.False(File.Exists(xml));
        }
    }
}

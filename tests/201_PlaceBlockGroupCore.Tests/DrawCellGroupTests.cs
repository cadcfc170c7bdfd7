using System;
using System.IO;
using System.Linq;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PlaceBlockGroupCore.Tests
{
    /// <summary>
    /// PELTELINDrawCellGroup typed into acad.exe's dispatch: the group's parameters come from the PELTELINDrawCellGroup
    /// environment variable, the pay-item database from the user's ZalroRa registry value, the AEC-merge file from the
    /// workspace folder (PELTELIN2026.C3D.LOCAL) and the marker block from the library beside the plug-in.
    /// </summary>
    public class DrawCellGroupTests : IDisposable
    {
        /// <summary>
        /// The "Custom" value under this current-user key names the pay-item database. Dispose
        /// deletes the key, and so does the test that runs without a database.
        /// </summary>
        private const string RegistryPath = "SOFTWARE\\VB and VBA Program Settings\\ZalroRa\\Database";
        /// <summary>
        /// xUnit builds a new instance for every test, so each test gets its own GUID-named folder.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "pbg-" + Guid.NewGuid().ToString("N"));
        private readonly string drawing;
        private readonly string payItemDb;
        private readonly string library;
        /// <summary>
        /// Set in the constructor as the line's handle in upper-case hex. Params writes it into
        /// ElementId so the command can find the line.
        /// </summary>
        private string lineHandle;

        /// <summary>
        /// The plug-in is expected in the test run's output folder; the library path is also
        /// derived from it.
        /// </summary>
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PlaceBlockGroupCore.dll");

        public DrawCellGroupTests()
        {
            Directory.CreateDirectory(dir);
            // The workspace holds the AEC-merge file under Data\Pay Item Data (the code's backslashes; MONO_IOMAP=all).
            Environment.SetEnvironmentVariable("PELTELIN2026.C3D.LOCAL", dir);
            Directory.CreateDirectory(Path.Combine(dir, "Data", "Pay Item Data"));
            // This merge file lists 706-1 measured in EA. One test overwrites it with a different
            // item.
            File.WriteAllText(Path.Combine(dir, "Data", "Pay Item Data", "AECMERGE.XML"),
                "<?xml version=\"1.0\" encoding=\"utf-8\"?><PayItemReference><PayItem><PayItemID><ID>706-1</ID></PayItemID>" +
                "<UnitOfMeasure units=\"EA\" /></PayItem></PayItemReference>");

            // The block library is looked up as Data\Blocks\<library> two folders above the plug-in.
            var binRoot = Directory.GetParent(Directory.GetParent(Path.GetDirectoryName(Plugin)).FullName).FullName;
            // This folder lies outside dir, so Dispose has to delete the library file separately.
            Directory.CreateDirectory(Path.Combine(binRoot, "Data", "Blocks"));
            library = Path.Combine(binRoot, "Data", "Blocks", "pbg-test-markers.dwg");
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForWrite);
                // The block name matches the pay item's Block and the CenterCell in Params; its
                // only geometry is a circle of radius 0.5 at the origin.
                var rpm = new BlockTableRecord { Name = "RPM" };
                bt.Add(rpm);
                // Registers the new record with the transaction, so the commit keeps it.
                tr.AddNewlyCreatedDBObject(rpm, true);
                rpm.AppendEntity(new Circle(Point3d.Origin, Vector3d.ZAxis, 0.5));
                // Commits before SaveAs so that the saved library contains the RPM definition.
                tr.Commit();
                db.SaveAs(library, DwgVersion.Current);
            }

            payItemDb = Path.Combine(dir, "PayitemDB.xml");
            // Most tests use this RPM entry; other tests rewrite the file before calling Run.
            WritePayItemDatabase("RPM");
            // Points the registry value at the database file just written.
            using (var key = Registry.CurrentUser.CreateSubKey(RegistryPath)) key.SetValue("Custom", payItemDb);

            // The drawing: one line along X, 100 long.
            drawing = Path.Combine(dir, "road.dwg");
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                var line = new Line(new Point3d(0, 0, 0), new Point3d(100, 0, 0));
                ms.AppendEntity(line);
                tr.AddNewlyCreatedDBObject(line, true);
                // Hex text of the handle, for example "2A" for 42; Params sends it as ElementId.
                lineHandle = line.Handle.Value.ToString("X");
                tr.Commit();
                db.SaveAs(drawing, DwgVersion.Current);
            }
        }

        public void Dispose()
        {
            // Both variables are cleared so that a later test does not start with this test's
            // parameters or workspace.
            Environment.SetEnvironmentVariable("PELTELINDrawCellGroup", null);
            Environment.SetEnvironmentVariable("PELTELIN2026.C3D.LOCAL", null);
            // The false argument means no exception is thrown when the key is already gone.
            Registry.CurrentUser.DeleteSubKeyTree(RegistryPath, false);
            File.Delete(library);
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// The Description "Raised pavement marker" matches the default display member. Passing ""
        /// for adhocs leaves out the Adhocs element entirely, while the default writes an empty
        /// one.
        /// </summary>
        private void WritePayItemDatabase(string markerBlock, string adhocs = "<Adhocs />")
        {
            File.WriteAllText(payItemDb,
                "<?xml version=\"1.0\" encoding=\"utf-8\"?><PayitemDatabase>" +
                "<Category Title=\"Pavement Markings\"><Category Title=\"Pavement Markers\">" +
                "<PayItem><Attributes><Id>706-1</Id><Description>Raised pavement marker</Description><Layer>0</Layer>" +
                "<Block>" + markerBlock + "</Block><BlockLibrary>pbg-test-markers.dwg</BlockLibrary>" + adhocs + "</Attributes></PayItem>" +
                "</Category></Category></PayitemDatabase>");
        }

        /// <summary>
        /// The picked point (50,5,0) lies 5 off the line's midpoint, with BeginBuffer 0 and
        /// CenterOffset 0. PayItemDatabaseLocation names the constructor's file and
        /// AECMergeDatabaseLocation is left empty.
        /// </summary>
        private string Params(string spacingStyle, double spacing, string displayMember) =>
            "<DrawCellGroup><ElementId>" + lineHandle + "</ElementId><PointX>50</PointX><PointY>5</PointY><PointZ>0</PointZ>" +
            "<BeginBuffer>0</BeginBuffer><Spacing>" + spacing + "</Spacing><SpacingStyle>" + spacingStyle + "</SpacingStyle>" +
            "<CenterCell>RPM</CenterCell><CenterOffset>0</CenterOffset><SelectedAlignment></SelectedAlignment>" +
            "<AssocAlignment>false</AssocAlignment><CenterDisplayMember>" + displayMember + "</CenterDisplayMember>" +
            "<PayItemDatabaseLocation>" + payItemDb + "</PayItemDatabaseLocation><AECMergeDatabaseLocation></AECMergeDatabaseLocation>" +
            "<AngleType>Relative</AngleType></DrawCellGroup>";

        /// <summary>
        /// The script is OPEN, then NETLOAD, then the given lines, joined by newlines. The captured
        /// console output is returned so that assertions can show it as their failure message.
        /// </summary>
        private (AcadSession session, string output) Run(string parameters, params string[] lines)
        {
            Environment.SetEnvironmentVariable("PELTELINDrawCellGroup", parameters);
            var output = new StringWriter();
            var all = new[] { "OPEN " + drawing, "NETLOAD " + Plugin }.Concat(lines).ToArray();
            var session = new AcadSession(new StringReader(string.Join("\n", all)), output);
            session.Run();
            return (session, output.ToString());
        }

        private static BlockReference[] Inserts(AcadSession session)
        {
            // Reads from the session's active document, which is the drawing opened by the script
            // rather than the file on disk.
            var db = session.ActiveDocument.Database;
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                // OfType drops the line and keeps only block references.
                return ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<BlockReference>().ToArray();
            }
        }

        /// <summary>
        /// Uses the pay item's description as the display member, so the lookup matches by
        /// description.
        /// </summary>
        private string Params(string spacingStyle, double spacing) => Params(spacingStyle, spacing, "Raised pavement marker");

        [Fact]
        public void DrawCellGroup_PlacesTheMarkerAlongTheElement()
        {
            var (session, output) = Run(Params("Increment", 10), "PELTELINDrawCellGroup");
            Assert.True(session.LastError == null, output);
            var inserts = Inserts(session);
            // Every 10 along the 100-long line from its start while short of its end, each with the pay item in its
            // extended data.
            Assert.Equal(10, inserts.Length);
            Assert.All(inserts, b => Assert.Equal("RPM", b.Name));
            // The inserts sit on the line (Y 0) even though the picked point has Y 5, because
            // CenterOffset is 0.
            Assert.All(inserts, b => Assert.Equal(0, b.Position.Y, 6));
            // Rounding to 6 places and sorting make the check independent of floating-point noise
            // and insertion order.
            Assert.Equal(Enumerable.Range(0, 10).Select(i => i * 10.0), inserts.Select(b => Math.Round(b.Position.X, 6)).OrderBy(x => x));
            // Each marker's extended data must hold the string "PayItem=706-1".
            Assert.All(inserts, b => Assert.Contains(b.XData.AsArray(), v => Convert.ToString(v.Value) == "PayItem=706-1"));
        }

        [Fact]
        public void DrawCellGroup_Once_PlacesOneMarker()
        {
            // Once places one marker, whatever the spacing.
            var (session, output) = Run(Params("Once", 10), "PELTELINDrawCellGroup");
            Assert.True(session.LastError == null, output);
            Assert.Single(Inserts(session));
        }

        [Fact]
        public void DrawCellGroup_PlacesTheMarkerAtUnitScale()
        {
            // The pay item names no scale: the marker goes in at scale 1.
            var (session, output) = Run(Params("Once", 10), "PELTELINDrawCellGroup");
            Assert.True(session.LastError == null, output);
            Assert.Equal(1.0, Inserts(session).Single().ScaleFactors.X);
        }

        [Theory]
        [InlineData("End Points", "0,100")]        // one at each end of the element
        [InlineData("Even", "5,35,65,95")]         // 30 apart, the remainder split between both ends
        [InlineData("Max Spacing", "0,25,50,75")]  // the even division of the length no wider than 30
        public void DrawCellGroup_SpacingStyles(string style, string expected)
        {
            // With spacing 30 on a length of 100, Even fits 3 gaps (90) and splits the remaining
            // 10 as 5 at each end, giving 5..95. Max Spacing needs 4 gaps because 100/30 is about
            // 3.3, and 100/4 gives 25.
            var (session, output) = Run(Params(style, 30), "PELTELINDrawCellGroup");
            Assert.True(session.LastError == null, output);
            Assert.Equal(expected, string.Join(",", Inserts(session).Select(b => Math.Round(b.Position.X, 6)).OrderBy(x => x)));
        }

        [Fact]
        public void DrawCellGroup_FindsTheMarkerByBlockAndTheNumberInTheDisplayText()
        {
            // No description matches the display text: the block name and the last bracketed number ("706-1") do.
            var (session, output) = Run(Params("Once", 10, "Marker (old) (706-1)"), "PELTELINDrawCellGroup");
            Assert.True(session.LastError == null, output);
            Assert.Single(Inserts(session));
        }

        [Fact]
        public void DrawCellGroup_PayItemWithoutAdhocsOrMergeEntry_KeepsItsExtendedData()
        {
            // The pay item has no Adhocs and the AEC-merge file lists another item: the marker still carries its pay
            // item, with the default unit of measure.
            WritePayItemDatabase("RPM", "");
            // Leaves 706-1 with no merge entry, so its unit must fall back to EA rather than take
            // the listed LF.
            File.WriteAllText(Path.Combine(dir, "Data", "Pay Item Data", "AECMERGE.XML"),
                "<?xml version=\"1.0\" encoding=\"utf-8\"?><PayItemReference><PayItem><PayItemID><ID>999-9</ID></PayItemID>" +
                "<UnitOfMeasure units=\"LF\" /></PayItem></PayItemReference>");
            var (session, output) = Run(Params("Once", 10), "PELTELINDrawCellGroup");
            Assert.True(session.LastError == null, output);
            var values = Inserts(session).Single().XData.AsArray().Select(v => Convert.ToString(v.Value)).ToArray();
            Assert.Contains("PayItem=706-1", values);
            Assert.Contains("UnitOfMeasure=EA", values);
        }

        [Fact]
        public void DrawCellGroup_WithoutAMatchingMarker_DrawsNothing()
        {
            // Neither the description nor block and number match: the marker is not found and nothing is placed.
            WritePayItemDatabase("OTHER");
            var (session, output) = Run(Params("Increment", 10, "Marker (706-1)"), "PELTELINDrawCellGroup");
            // A missing marker is not an error: LastError stays null and nothing is inserted.
            Assert.True(session.LastError == null, output);
            Assert.Empty(Inserts(session));
        }

        [Fact]
        public void DrawCellGroup_WithoutAPayItemDatabase_DrawsNothing()
        {
            // The user's database value is missing: the command says so and stops.
            Registry.CurrentUser.DeleteSubKeyTree(RegistryPath, false);
            var (session, output) = Run(Params("Increment", 10), "PELTELINDrawCellGroup");
            // A missing database also leaves LastError null; the command stops without inserting
            // anything.
            Assert.True(session.LastError == null, output);
            Assert.Empty(Inserts(session));
        }

        [Fact]
        public void DrawCellGroup_BadParameters_AreReported()
        {
            // Parameters that are not XML must end the command with an InvalidOperationException
            // and no inserts.
            var (session, output) = Run("not xml", "PELTELINDrawCellGroup");
            Assert.IsType<InvalidOperationException>(session.LastError);
            Assert.Empty(Inserts(session));
        }
    }
}

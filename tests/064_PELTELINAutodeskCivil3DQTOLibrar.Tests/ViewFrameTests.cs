/*
 * Exercises ViewFrameGroupInfo on a drawing built with the AutoCAD database API, saved to a
 * temporary folder per instance and opened as the active document by an AcadSession. Open
 * registers the xdata application names and adds the two alignments, optionally the view frame
 * group and a group without match lines, and any extra entities. It then runs OPEN and fails on a
 * session error. The cases load view frame groups, collect entities tagged with pay items, or clip
 * sheets inside a locked-document transaction, and read the results back in a second transaction.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using PELTELIN.Autodesk.Civil3D.QTOLibrary;
using Xunit;
using AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace QTOLibrary.Tests
{
    /// <summary>
    /// The view-frame library on a drawing opened through acad.exe's dispatch: alignments CL (along +x) and SR, a view
    /// frame group of two sheets on CL that meet at the match line at station 1000, and lines tagged with pay items.
    /// </summary>
    public class ViewFrameTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "qto064-" + Guid.NewGuid().ToString("N"));
        private string Drawing => Path.Combine(dir, "sheets.dwg");

        public ViewFrameTests() => Directory.CreateDirectory(dir);

        public void Dispose()
        {
            // A new session closes the drawings the test left open.
            new AcadSession(new StringReader(""), new StringWriter());
            // An IOException while deleting is ignored, so a folder still in use does not fail the
            // case.
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }

        /// <summary>
        /// Builds a horizontal line at height y from x1 to x2 with two xdata blocks. ZalroRa names
        /// its alignment, where an empty name matches any alignment, as the selection case shows.
        /// AeccUiQTOEntityPayItemData holds pay item 0570 1 2.
        /// </summary>
        private static Line Tagged(double x1, double x2, double y, string alignment, bool visible = true)
        {
            var line = new Line(new Point3d(x1, y, 0), new Point3d(x2, y, 0)) { Visible = visible };
            line.XData = new ResultBuffer(
                new TypedValue(1001, "ZalroRa"), new TypedValue(1000, "AlignmentName=" + alignment),
                new TypedValue(1001, "AeccUiQTOEntityPayItemData"), new TypedValue(1000, "0570 1 2"));
            return line;
        }

        /// <summary>Saves the drawing (with the given extra entities) and opens it through acad's dispatch.</summary>
        private void Open(bool withGroup, params Entity[] elements)
        {
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                // Each application name used in xdata must be in the RegAppTable before entities
                // carrying that xdata are written, so both names are added first.
                var apps = (RegAppTable)tr.GetObject(db.RegAppTableId, OpenMode.ForWrite);
                foreach (var app in new[] { "ZalroRa", "AeccUiQTOEntityPayItemData" })
                    apps.Add(new RegAppTableRecord { Name = app });
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                // CL runs along +x from 0 to 2000 at y = 0, and SR runs parallel to it at y = 500.
                var cl = ms.AppendEntity(new Alignment { Name = "CL", StartPoint = new Point2d(0, 0), EndPoint = new Point2d(2000, 0) });
                ms.AppendEntity(new Alignment { Name = "SR", StartPoint = new Point2d(0, 500), EndPoint = new Point2d(2000, 500) });
                if (withGroup)
                {
                    var group = new ViewFrameGroup { Name = "VFG" };
                    ms.AppendEntity(group);
                    // VF-1 covers stations 0–1000, but its frame reaches x = 1050, overlapping
                    // VF-2 (from x = 950) by 100 across the match line. Its Sheet "Layout1 |
                    // C-101" yields sheet number C-101, while VF-2 has no Sheet and is numbered by
                    // its name.
                    group.AddViewFrame(ms.AppendEntity(new ViewFrame
                    {
                        Name = "VF-1", AlignmentId = cl, StartStation = 0, EndStation = 1000, Sheet = "Layout1 | C-101",
                        Corner1 = new Point2d(0, -100), Corner2 = new Point2d(1050, -100), Corner3 = new Point2d(1050, 100), Corner4 = new Point2d(0, 100)
                    }));
                    group.AddViewFrame(ms.AppendEntity(new ViewFrame
                    {
                        Name = "VF-2", AlignmentId = cl, StartStation = 1000, EndStation = 2000,
                        Corner1 = new Point2d(950, -100), Corner2 = new Point2d(2000, -100), Corner3 = new Point2d(2000, 100), Corner4 = new Point2d(950, 100)
                    }));
                    // The match line crosses CL at station 1000, where x = 1000.
                    group.AddMatchLine(ms.AppendEntity(new MatchLine
                    {
                        AlignmentId = cl, Station = 1000, FirstPoint = new Point2d(1000, -80), SecondPoint = new Point2d(1000, 80)
                    }));
                    // A group without match lines is no sheet set: it is skipped.
                    var single = new ViewFrameGroup { Name = "Lonely" };
                    ms.AppendEntity(single);
                    single.AddViewFrame(ms.AppendEntity(new ViewFrame { Name = "VF-9", AlignmentId = cl, Corner2 = new Point2d(10, 0), Corner3 = new Point2d(10, 10), Corner4 = new Point2d(0, 10) }));
                }
                // Appending assigns the handles that the later assertions compare against.
                foreach (var e in elements) ms.AppendEntity(e);
                tr.Commit();
                db.SaveAs(Drawing, DwgVersion.Current);
            }
            var output = new StringWriter();
            var session = new AcadSession(new StringReader("OPEN " + Drawing), output);
            session.Run();
            Assert.Null(session.LastError);
        }

        private static List<Point2d> Vertices(Polyline p) => Enumerable.Range(0, p.NumberOfVertices).Select(p.GetPoint2dAt).ToList();

        [Fact]
        public void LoadViewFrameGroups_GivesTheSheetsAndTheirClipBoundariesFromTheMatchLines()
        {
            Open(true);
            var groups = new ViewFrameGroupInfo().LoadViewFrameGroups();

            var group = Assert.Single(groups);
            Assert.Equal("VFG", group.viewFrameGroupName);
            Assert.Equal("CL", group.alignmentName);
            Assert.Equal(1000, Assert.Single(group.matchLineDataList).station);
            Assert.Equal(new[] { "C-101", "VF-2" }, group.viewFrameDataList.Select(f => f.sheetNumber));

            // The first sheet ends at the match line (leading), the second starts there (trailing).
            var first = group.viewFrameDataList[0];
            Assert.NotNull(first.leadingMatchLine);
            Assert.Null(first.trailingMatchLine);
            // The clip boundary is the frame cut at the match line. VF-1's x range 0–1050 becomes
            // 0–1000, traced from the match line's lower end round to the frame's start.
            Assert.Equal(new[] { new Point2d(1000, -100), new Point2d(1000, 100), new Point2d(0, 100), new Point2d(0, -100) }, Vertices(first.clippingPolyLine));
            var second = group.viewFrameDataList[1];
            Assert.Null(second.leadingMatchLine);
            Assert.NotNull(second.trailingMatchLine);
            // For VF-2, the side at x = 950 is replaced by the match line at x = 1000, giving the
            // range 1000–2000.
            Assert.Equal(new[] { new Point2d(2000, -100), new Point2d(2000, 100), new Point2d(1000, 100), new Point2d(1000, -100) }, Vertices(second.clippingPolyLine));
            Assert.True(second.clippingPolyLine.Closed);
        }

        [Fact]
        public void GetObjectIdsWithPayItemData_KeepsVisibleTaggedEntitiesOfTheAlignment()
        {
            var onCl = Tagged(10, 20, 0, "CL");
            var onSr = Tagged(10, 20, 500, "SR");
            var anyAlignment = Tagged(30, 40, 0, "");
            var hidden = Tagged(50, 60, 0, "CL", visible: false);
            var untagged = new Line(new Point3d(0, 0, 0), new Point3d(1, 1, 0));
            Open(false, onCl, onSr, anyAlignment, hidden, untagged);

            // The alignment name "cl" matches CL regardless of case. Of the five lines, only onCl
            // and anyAlignment pass, in the order they were appended; SR's line, the hidden line
            // and the untagged line are left out.
            var ids = ViewFrameGroupInfo.GetObjectIdsWithPayItemData(false, "cl");
            var handles = ids.Cast<ObjectId>().Select(id => id.Handle).ToList();
            Assert.Equal(new[] { onCl.Handle, anyAlignment.Handle }, handles);
            // Without an alignment name, every visible tagged line counts: onCl, onSr and
            // anyAlignment.
            Assert.Equal(3, ViewFrameGroupInfo.GetObjectIdsWithPayItemData(false).Count);
        }

        [Fact]
        public void ClipSheets_CopiesThePayItemsOntoEachSheetLayerWithItsBoundary()
        {
            // The curb's first segment, at y = 20 from x = 100 to 1500, crosses sheet 1's boundary
            // at x = 1000. Its second segment, at x = 1500, lies wholly off sheet 1.
            var curb = new Polyline();
            curb.AddVertexAt(0, new Point2d(100, 20), 0, 0, 0);
            curb.AddVertexAt(1, new Point2d(1500, 20), 0, 0, 0);
            curb.AddVertexAt(2, new Point2d(1500, 40), 0, 0, 0);
            curb.XData = Tagged(0, 1, 0, "CL").XData;
            // The SR line at y = 0, from x = 200 to 300, lies inside sheet 1.
            Open(true, curb, Tagged(200, 300, 0, "SR"));
            var info = new ViewFrameGroupInfo();
            var frames = info.LoadViewFrameGroups()[0].viewFrameDataList;

            var doc = AcadApp.DocumentManager.MdiActiveDocument;
            // ClipSheets writes to the drawing from outside a command, so the document is locked
            // around the transaction.
            using (doc.LockDocument())
            using (var tr = doc.TransactionManager.StartTransaction())
            {
                info.ClipSheets(frames, tr);
                tr.Commit();
            }

            using (var tr = doc.TransactionManager.StartTransaction())
            {
                var layers = (LayerTable)tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead);
                // Each sheet gets a layer named ViewFrame- plus its sheet number.
                Assert.True(layers.Has("ViewFrame-C-101"));
                Assert.True(layers.Has("ViewFrame-VF-2"));
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(doc.Database), OpenMode.ForRead);
                var onSheet1 = ms.Cast<ObjectId>().Select(id => (Entity)tr.GetObject(id, OpenMode.ForRead)).Where(e => e.Layer == "ViewFrame-C-101").ToList();
                // The boundary, and of the copies (the curb exploded into its two segments, each with the pay item, and
                // the SR line) those crossing or inside the boundary: the copies wholly off the sheet are erased.
                Assert.Contains(onSheet1, e => e is Polyline p && p.Closed && p.NumberOfVertices == 4);
                var copies = onSheet1.OfType<Line>().Where(l => l.GetXDataForApplication("AeccUiQTOEntityPayItemData") != null).ToList();
                // Two copies remain: the curb's crossing segment and the SR line. The curb's
                // segment at x = 1500 is erased.
                Assert.Equal(2, copies.Count);
                Assert.DoesNotContain(copies, l => l.StartPoint.X >= 1500 && l.EndPoint.X >= 1500);
                // Only the copies on the sheet's layer along the sheet's alignment are the sheet's pay items.
                var sheet1Items = frames[0].payitemObjectIds.Cast<ObjectId>().Select(id => (Entity)tr.GetObject(id, OpenMode.ForRead)).ToList();
                // The SR copy lies on the sheet's layer but along SR, so only the curb segment is
                // the sheet's pay item.
                var item = Assert.Single(sheet1Items);
                Assert.Equal("ViewFrame-C-101", item.Layer);
                // The drawing's own objects, on the locked layers, stay.
                Assert.Contains(ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)), o => o is Polyline p && !p.Closed && p.Layer == "0");
                tr.Commit();
            }
        }

        [Fact]
        public void ClipSheets_UnderACommaDecimalCulture_KeepsThePayItemsOnTheSheet()
        {
            // Both lines lie along CL at y = 0.5. The first is inside the boundary built below,
            // and the second, from x = 1500 to 1600, is outside it.
            Open(false, Tagged(10, 20, 0.5, "CL"), Tagged(1500, 1600, 0.5, "CL"));
            var boundary = new Polyline { Closed = true };
            // Corners with fractional coordinates, which de-DE writes with a decimal comma.
            var corners = new[] { new Point2d(0.5, -99.5), new Point2d(999.5, -99.5), new Point2d(999.5, 99.5), new Point2d(0.5, 99.5) };
            for (int i = 0; i < corners.Length; i++) boundary.AddVertexAt(i, corners[i], 0, 0, 0);
            // A frame built by hand from a sheet number, an Alignment named CL and the closed
            // boundary, without loading a view frame group.
            var frame = new ViewFrameData { sheetNumber = "C-101", alignment = new Alignment { Name = "CL" }, clippingPolyLine = boundary };

            var doc = AcadApp.DocumentManager.MdiActiveDocument;
            // The thread's culture is saved and restored in finally, so later cases run under the
            // original culture.
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                using (doc.LockDocument())
                using (var tr = doc.TransactionManager.StartTransaction())
                {
                    new ViewFrameGroupInfo().ClipSheets(new List<ViewFrameData> { frame }, tr);
                    tr.Commit();
                }
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }

            // The copy on the sheet stays its pay item; the one off the sheet is erased.
            using (var tr = doc.TransactionManager.StartTransaction())
            {
                var item = (Line)tr.GetObject(Assert.Single(frame.payitemObjectIds.Cast<ObjectId>()), OpenMode.ForRead);
                // The kept item is the line starting at x = 10, inside the boundary.
                Assert.Equal(10, item.StartPoint.X);
                tr.Commit();
            }
        }
    }
}

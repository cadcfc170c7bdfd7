// Stand-in for Autodesk.AutoCAD.EditorInput.Editor (continued): crossing-window selection — the entities of the
// current space whose extents meet the window's box (in plan), passing the filter.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using AutodeskHost;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        public PromptSelectionResult SelectCrossingWindow(Point3d pt1, Point3d pt2, SelectionFilter filter)
        {
            double x0 = System.Math.Min(pt1.X, pt2.X), x1 = System.Math.Max(pt1.X, pt2.X);
            double y0 = System.Math.Min(pt1.Y, pt2.Y), y1 = System.Math.Max(pt1.Y, pt2.Y);
            var ids = SpaceEntities().Where(e => e.Bounds is Extents3d b && b.MinPoint.X <= x1 && b.MaxPoint.X >= x0 && b.MinPoint.Y <= y1 && b.MaxPoint.Y >= y0)
                .Where(e => filter == null || filter.Value == null || filter.Value.Length == 0 || SelectionFilterMatch.Matches(e, filter.Value))
                .Select(e => e.ObjectId).ToList();
            return new PromptSelectionResult(ids.Count == 0 ? PromptStatus.Error : PromptStatus.OK, ids.Count == 0 ? null : new SelectionSet(ids));
        }
    }
}

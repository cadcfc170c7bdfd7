using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace PavementMarkingToolsCore.Drawing
{
    /// <summary>
    /// The chevrons of a diverge (or merge) area: along the centre line between the two edge curves, every stripe
    /// plus skip length of the pay item, a V from the first edge through the centre line to the second, its arms
    /// reaching back against the direction of the centre line.
    /// </summary>
    public static class DivergeStripes
    {
        /// <summary>The chevron spacing when the pay item names no stripe or skip length.</summary>
        private const double DefaultSpacing = 20.0;

        public static void Draw(PavementMarking pm, Polyline centerLine, Curve curve1, Curve curve2, string alignmentName)
        {
            if (pm == null || centerLine == null || curve1 == null || curve2 == null) return;
            double spacing = pm.StripeLength + pm.SkipLength;
            if (spacing <= 0) spacing = DefaultSpacing;

            using (Active.Document.LockDocument())
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                for (double station = spacing; station < centerLine.Length; station += spacing)
                {
                    Point3d tip = centerLine.GetPointAtDist(station);
                    // The arms end on the edges at the point of the centre line half a width back.
                    Point3d a = curve1.GetClosestPointTo(tip, false);
                    Point3d b = curve2.GetClosestPointTo(tip, false);
                    double back = Math.Min(station, a.DistanceTo(b) / 2);
                    Point3d behind = centerLine.GetPointAtDist(station - back);
                    Point3d arm1 = curve1.GetClosestPointTo(behind, false);
                    Point3d arm2 = curve2.GetClosestPointTo(behind, false);

                    Polyline chevron = new Polyline();
                    chevron.AddVertexAt(0, new Point2d(arm1.X, arm1.Y), 0, 0, 0);
                    chevron.AddVertexAt(1, new Point2d(tip.X, tip.Y), 0, 0, 0);
                    chevron.AddVertexAt(2, new Point2d(arm2.X, arm2.Y), 0, 0, 0);
                    ObjectId id = StripeDrawing.Append(tr, pm, chevron, alignmentName ?? string.Empty, null);
                    StripingUtilityDWG.AddStripeXrecord(id, pm, alignmentName ?? string.Empty);
                }
                tr.Commit();
            }
        }
    }
}

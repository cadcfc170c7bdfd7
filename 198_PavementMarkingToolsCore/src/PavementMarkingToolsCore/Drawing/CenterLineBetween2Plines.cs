using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;

namespace PavementMarkingToolsCore.Drawing
{
    /// <summary>
    /// The path midway between two curves (the separation and diverge stripes are laid along it).
    /// </summary>
    public static class CenterLineBetween2Plines
    {
        /// <summary>Samples along it.</summary>
        private const int Samples = 100;

        /// <summary>
        /// Walks the alignment (or, without one, the first curve) and joins the midpoints between the nearest
        /// points of both curves; null when the curves give fewer than two distinct midpoints.
        /// </summary>
        public static Polyline GetCenterLineCurve(Curve curve1, Curve curve2, Alignment alignment)
        {
            if (curve1 == null || curve2 == null) return null;
            Curve path = alignment?.BaseCurve ?? curve1;
            double length = path.GetDistanceAtParameter(path.EndParam) - path.GetDistanceAtParameter(path.StartParam);
            if (length <= 0) return null;

            Polyline center = new Polyline();
            Point3d last = Point3d.Origin;
            for (int i = 0; i <= Samples; i++)
            {
                Point3d onPath = path.GetPointAtDist(length * i / Samples);
                Point3d a = curve1.GetClosestPointTo(onPath, false);
                Point3d b = curve2.GetClosestPointTo(onPath, false);
                Point3d mid = new Point3d((a.X + b.X) / 2, (a.Y + b.Y) / 2, 0);
                if (center.NumberOfVertices > 0 && mid.DistanceTo(last) < 1e-6) continue;
                center.AddVertexAt(center.NumberOfVertices, new Point2d(mid.X, mid.Y), 0, 0, 0);
                last = mid;
            }
            return center.NumberOfVertices < 2 ? null : center;
        }
    }
}

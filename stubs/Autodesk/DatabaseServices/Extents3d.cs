// Stand-in for Autodesk.AutoCAD.DatabaseServices.Extents3d: the box an entity fills.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct Extents3d
    {
        public Extents3d(Point3d min, Point3d max) { minPoint = min; maxPoint = max; }

        private Point3d minPoint, maxPoint;
        public Point3d MinPoint => minPoint;
        public Point3d MaxPoint => maxPoint;

        public static bool operator ==(Extents3d a, Extents3d b) => a.MinPoint == b.MinPoint && a.MaxPoint == b.MaxPoint;
        public static bool operator !=(Extents3d a, Extents3d b) => !(a == b);
        public override bool Equals(object obj) => obj is Extents3d other && this == other;
        public override int GetHashCode() => MinPoint.GetHashCode() ^ MaxPoint.GetHashCode();

        /// <summary>Grows this box to hold the other.</summary>
        public void AddExtents(Extents3d other)
        {
            minPoint = new Point3d(System.Math.Min(MinPoint.X, other.MinPoint.X), System.Math.Min(MinPoint.Y, other.MinPoint.Y), System.Math.Min(MinPoint.Z, other.MinPoint.Z));
            maxPoint = new Point3d(System.Math.Max(MaxPoint.X, other.MaxPoint.X), System.Math.Max(MaxPoint.Y, other.MaxPoint.Y), System.Math.Max(MaxPoint.Z, other.MaxPoint.Z));
        }

        /// <summary>The box around the eight corners moved by the matrix.</summary>
        public void TransformBy(Matrix3d transform)
        {
            double[] xs = { MinPoint.X, MaxPoint.X }, ys = { MinPoint.Y, MaxPoint.Y }, zs = { MinPoint.Z, MaxPoint.Z };
            bool first = true;
            Point3d lo = default(Point3d), hi = default(Point3d);
            foreach (var x in xs) foreach (var y in ys) foreach (var z in zs)
            {
                var p = transform.Transform(new Point3d(x, y, z));
                lo = first ? p : new Point3d(System.Math.Min(lo.X, p.X), System.Math.Min(lo.Y, p.Y), System.Math.Min(lo.Z, p.Z));
                hi = first ? p : new Point3d(System.Math.Max(hi.X, p.X), System.Math.Max(hi.Y, p.Y), System.Math.Max(hi.Z, p.Z));
                first = false;
            }
            minPoint = lo; maxPoint = hi;
        }
    }
}

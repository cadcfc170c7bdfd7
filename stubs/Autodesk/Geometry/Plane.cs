// Stand-in for Autodesk.AutoCAD.Geometry.Plane: a plane through a point with its normal (the stand-in's
// intersections project onto the XY plane).
namespace Autodesk.AutoCAD.Geometry
{
    public class Plane
    {
        public Plane() : this(Point3d.Origin, new Vector3d(0, 0, 1)) { }
        public Plane(Point3d origin, Vector3d normal) { PointOnPlane = origin; Normal = normal; }

        public Point3d PointOnPlane { get; }
        public Vector3d Normal { get; }

        /// <summary>The point at (u, v) in the plane: its axes are X and Y for a Z normal, else the world Z axis
        /// crossed with the normal (u) and the normal crossed with that (v).</summary>
        public Point3d EvaluatePoint(Point2d parameter)
        {
            var n = Normal.GetNormal();
            var u = new Vector3d(0, 0, 1).CrossProduct(n);
            if (u.IsZeroLength()) u = new Vector3d(1, 0, 0);
            u = u.GetNormal();
            var v = n.CrossProduct(u).GetNormal();
            return PointOnPlane + new Vector3d(u.X * parameter.X + v.X * parameter.Y, u.Y * parameter.X + v.Y * parameter.Y, u.Z * parameter.X + v.Z * parameter.Y);
        }
    }
}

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
    }
}

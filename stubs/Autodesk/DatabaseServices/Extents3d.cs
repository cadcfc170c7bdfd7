// Stand-in for Autodesk.AutoCAD.DatabaseServices.Extents3d: the box an entity fills.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct Extents3d
    {
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }

        public Point3d MinPoint { get; }
        public Point3d MaxPoint { get; }
    }
}

// Stand-in for Autodesk.AutoCAD.DatabaseServices.PolylineVertex3d: a vertex of a 3D polyline (Polyline3d).
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class PolylineVertex3d : Entity
    {
        private Point3d position;

        public PolylineVertex3d() { }
        public PolylineVertex3d(Point3d position) { this.position = position; }

        public Point3d Position { get => position; set { RecordChange(); position = value; } }
    }
}

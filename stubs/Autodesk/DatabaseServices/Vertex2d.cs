// Stand-in for Autodesk.AutoCAD.DatabaseServices.Vertex2d: a vertex of an old-style 2D polyline (Polyline2d).
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Vertex2d : Entity
    {
        private Point3d position;

        public Vertex2d() { }

        public Point3d Position { get => position; set { RecordChange(); position = value; } }
    }
}

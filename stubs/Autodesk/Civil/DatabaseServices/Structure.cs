// Stand-in for Autodesk.Civil.DatabaseServices.Structure: a pipe-network structure (manhole, inlet) placed at a point.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class Structure : Entity
    {
        private Point3d position;

        public Point3d Position { get => position; set { RecordChange(); position = value; } }

        public override void TransformBy(Matrix3d transform) { RecordChange(); position = transform.Transform(position); }
    }
}

// Stand-in for Autodesk.Civil.DatabaseServices.Pipe: a pipe-network pipe from its start point to its end point.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class Pipe : Entity
    {
        private Point3d startPoint, endPoint;

        public Point3d StartPoint { get => startPoint; set { RecordChange(); startPoint = value; } }
        public Point3d EndPoint { get => endPoint; set { RecordChange(); endPoint = value; } }

        public override void TransformBy(Matrix3d transform)
        {
            RecordChange();
            startPoint = transform.Transform(startPoint);
            endPoint = transform.Transform(endPoint);
        }
    }
}

// Stand-in for Autodesk.AutoCAD.DatabaseServices.Line: a straight line between two points.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Line : Entity
    {
        private Point3d startPoint, endPoint;

        public Line() { }
        public Line(Point3d pointer1, Point3d pointer2) { startPoint = pointer1; endPoint = pointer2; }

        public Point3d StartPoint { get => startPoint; set { RecordChange(); startPoint = value; } }
        public Point3d EndPoint { get => endPoint; set { RecordChange(); endPoint = value; } }

        public Vector3d Delta => endPoint - startPoint;
        public double Length => Delta.Length;
        public double Angle => new Vector2d(Delta.X, Delta.Y).Angle;

        public override void TransformBy(Matrix3d transform)
        {
            StartPoint = transform.Transform(startPoint);
            EndPoint = transform.Transform(endPoint);
        }
    }
}

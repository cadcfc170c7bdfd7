// Stand-in for Autodesk.AutoCAD.DatabaseServices.Line: a straight line between two points; its parameter is the
// distance from the start point.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Line : Curve
    {
        private Point3d startPoint, endPoint;

        public Line() { }
        public Line(Point3d pointer1, Point3d pointer2) { startPoint = pointer1; endPoint = pointer2; }

        public override Point3d StartPoint { get => startPoint; set { RecordChange(); startPoint = value; } }
        public override Point3d EndPoint { get => endPoint; set { RecordChange(); endPoint = value; } }

        public Vector3d Delta => endPoint - startPoint;
        public double Length => Delta.Length;
        public double Angle => new Vector2d(Delta.X, Delta.Y).Angle;

        public override double StartParam => 0.0;
        public override double EndParam => Length;

        /// <summary>
        /// This stub extrapolates parameters beyond either end along the line, and Extend depends
        /// on that; the host's Line throws eInvalidInput for a parameter off the curve.
        /// </summary>
        public override Point3d GetPointAtParameter(double value) => Length == 0 ? startPoint : startPoint + Delta.GetNormal() * value;

        protected override double NearestParameter(Point3d point, bool extend)
        {
            if (Length == 0) return 0;
            double t = (point - startPoint).DotProduct(Delta.GetNormal());
            return extend ? t : System.Math.Max(0, System.Math.Min(Length, t));
        }

        /// <summary>Extends the line to a parameter (a distance from the start) beyond either end.</summary>
        public void Extend(double newParameter)
        {
            if (newParameter > EndParam) EndPoint = GetPointAtParameter(newParameter);
            else if (newParameter < StartParam) StartPoint = GetPointAtParameter(newParameter);
            else throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: parameter within the line");
        }

        public override Vector3d GetFirstDerivative(double value) => Delta.GetNormal();
        public override double GetDistanceAtParameter(double value) => value;
        public override double GetParameterAtDistance(double dist) => dist;

        /// <summary>The line moved sideways by the distance (right of its direction when positive).</summary>
        public override DBObjectCollection GetOffsetCurves(double offsetDist)
        {
            var n = Length == 0 ? new Vector3d(1, 0, 0) : Delta.GetNormal();
            var shift = new Vector3d(n.Y, -n.X, 0) * offsetDist;
            var list = new DBObjectCollection();
            list.Add(new Line(startPoint + shift, endPoint + shift));
            return list;
        }

        public override void TransformBy(Matrix3d transform)
        {
            StartPoint = transform.Transform(startPoint);
            EndPoint = transform.Transform(endPoint);
        }
    }
}

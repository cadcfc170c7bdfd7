// Stand-in for Autodesk.AutoCAD.DatabaseServices.Circle: a circle by centre, normal and radius; its parameter is
// the angle (radians) from the plane's X axis (the arbitrary-axis rule of the DXF format), counter-clockwise.
using System;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Circle : Curve
    {
        private Point3d center;
        private Vector3d normal = Vector3d.ZAxis;
        private double radius;

        public Circle() { }
        public Circle(Point3d center, Vector3d normal, double radius) { this.center = center; this.normal = normal; this.radius = radius; }

        public Point3d Center { get => center; set { RecordChange(); center = value; } }
        public Vector3d Normal { get => normal; set { RecordChange(); normal = value; } }
        public double Radius { get => radius; set { RecordChange(); radius = value; } }

        public double Diameter { get => 2 * radius; set => Radius = value / 2; }
        public double Circumference => 2 * Math.PI * radius;
        public override double Area => Math.PI * radius * radius;
        public override bool Closed => true;
        public override bool IsPeriodic => true;

        private Vector3d XAxis
        {
            get
            {
                var n = normal.GetNormal();
                var x = Math.Abs(n.X) < 1.0 / 64 && Math.Abs(n.Y) < 1.0 / 64 ? Vector3d.YAxis.CrossProduct(n) : Vector3d.ZAxis.CrossProduct(n);
                return x.GetNormal();
            }
        }

        private Vector3d YAxis => normal.GetNormal().CrossProduct(XAxis);

        public override double StartParam => 0.0;
        public override double EndParam => 2 * Math.PI;

        public override Point3d GetPointAtParameter(double value) => center + XAxis * (radius * Math.Cos(value)) + YAxis * (radius * Math.Sin(value));

        protected override double NearestParameter(Point3d point, bool extend)
        {
            var v = point - center;
            double a = Math.Atan2(v.DotProduct(YAxis), v.DotProduct(XAxis));
            return a < 0 ? a + 2 * Math.PI : a;
        }

        public override Vector3d GetFirstDerivative(double value) => XAxis * (-radius * Math.Sin(value)) + YAxis * (radius * Math.Cos(value));
        public override double GetDistanceAtParameter(double value) => value * radius;
        public override double GetParameterAtDistance(double dist) => radius == 0 ? 0 : dist / radius;

        /// <summary>
        /// The radius here is the length of the transformed X axis and the scale is not checked for
        /// uniformity, whereas AutoCAD's Circle.TransformBy throws eCannotScaleNonUniformly when a
        /// non-uniform scale is applied.
        /// </summary>
        public override void TransformBy(Matrix3d transform)
        {
            var r = transform.Transform(new Vector3d(radius, 0, 0)).Length;
            Center = transform.Transform(center);
            Normal = transform.Transform(normal).GetNormal();
            Radius = r;
        }
    }
}

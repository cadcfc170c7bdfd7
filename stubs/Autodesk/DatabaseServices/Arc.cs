// Stand-in for Autodesk.AutoCAD.DatabaseServices.Arc: a circular arc in the XY plane, counter-clockwise from
// StartAngle to EndAngle; its parameter is the angle.
using System;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Arc : Curve
    {
        private Point3d center;
        private double radius, startAngle, endAngle;

        public Arc() { }
        public Arc(Point3d center, double radius, double startAngle, double endAngle)
        {
            this.center = center; this.radius = radius; this.startAngle = startAngle; this.endAngle = endAngle;
        }

        public Point3d Center { get => center; set { RecordChange(); center = value; } }
        public double Radius { get => radius; set { RecordChange(); radius = value; } }
        public double StartAngle { get => startAngle; set { RecordChange(); startAngle = value; } }
        public double EndAngle { get => endAngle; set { RecordChange(); endAngle = value; } }

        [AutodeskHost.HostTransient]
        public double TotalAngle { get { double a = (endAngle - startAngle) % (2 * Math.PI); return a <= 0 ? a + 2 * Math.PI : a; } }

        public override double StartParam => startAngle;
        public override double EndParam => startAngle + TotalAngle;

        public override Point3d GetPointAtParameter(double value) =>
            new Point3d(center.X + radius * Math.Cos(value), center.Y + radius * Math.Sin(value), center.Z);

        protected override double NearestParameter(Point3d point, bool extend)
        {
            double a = Math.Atan2(point.Y - center.Y, point.X - center.X);
            while (a < startAngle) a += 2 * Math.PI;
            while (a > startAngle + 2 * Math.PI) a -= 2 * Math.PI;
            if (extend || a <= EndParam) return a;
            return a - EndParam < startAngle + 2 * Math.PI - a ? EndParam : startAngle;
        }

        public override Vector3d GetFirstDerivative(double value) => new Vector3d(-radius * Math.Sin(value), radius * Math.Cos(value), 0);
        public override double GetDistanceAtParameter(double value) => (value - startAngle) * radius;
        public override double GetParameterAtDistance(double dist) => startAngle + dist / radius;

        /// <summary>
        /// Only the mapped start point and centre are used, so the arc always sweeps
        /// counter-clockwise from the new start. Under a mirroring transform the arc lands on the
        /// wrong side, whereas AutoCAD keeps the mirrored shape.
        /// </summary>
        public override void TransformBy(Matrix3d transform)
        {
            var s = transform.Transform(StartPoint);
            Center = transform.Transform(center);
            double turn = Math.Atan2(s.Y - center.Y, s.X - center.X) - startAngle;
            double total = TotalAngle;
            Radius = s.DistanceTo(center);
            StartAngle = startAngle + turn;
            EndAngle = startAngle + total;
        }
    }
}

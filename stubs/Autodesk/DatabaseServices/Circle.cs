// Stand-in for Autodesk.AutoCAD.DatabaseServices.Circle: a circle by centre, normal and radius.
using System;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Circle : Entity
    {
        private Point3d center;
        private Vector3d normal = Vector3d.ZAxis;
        private double radius;

        public Circle() { }
        public Circle(Point3d center, Vector3d normal, double radius) { this.center = center; this.normal = normal; this.radius = radius; }

        public Point3d Center { get => center; set { RecordChange(); center = value; } }
        public Vector3d Normal { get => normal; set { RecordChange(); normal = value; } }
        public double Radius { get => radius; set { RecordChange(); radius = value; } }

        public double Diameter => 2 * radius;
        public double Circumference => 2 * Math.PI * radius;
        public double Area => Math.PI * radius * radius;

        public override void TransformBy(Matrix3d transform)
        {
            var r = transform.Transform(new Vector3d(radius, 0, 0)).Length;
            Center = transform.Transform(center);
            Normal = transform.Transform(normal).GetNormal();
            Radius = r;
        }
    }
}

// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline: a lightweight polyline of straight segments in the
// XY plane at its Elevation (the stand-in keeps no arc segments: a vertex with a bulge is refused); its
// parameter counts vertices.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Polyline : Curve
    {
        private readonly List<Point2d> vertices = new List<Point2d>();
        private bool closed;
        private double elevation;

        public Polyline() { }
        public Polyline(int vertices) { }

        public override bool Closed { get => closed; set => SetClosed(value); }
        public void SetClosed(bool value) { RecordChange(); closed = value; }
        public double Elevation { get => elevation; set { RecordChange(); elevation = value; } }
        [AutodeskHost.HostTransient] public int NumberOfVertices => vertices.Count;

        /// <summary>
        /// startWidth and endWidth are dropped here, whereas AutoCAD keeps a start and end width
        /// for each segment.
        /// </summary>
        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        {
            if (bulge != 0) throw new Runtime.Exception(ErrorStatus.NotImplementedYet, "Arc segments are not kept by the stand-in.");
            RecordChange();
            vertices.Insert(index, pt);
        }

        public Point2d GetPoint2dAt(int index) => vertices[index];
        public Point3d GetPoint3dAt(int index) => new Point3d(vertices[index].X, vertices[index].Y, elevation);

        private int SegmentCount => vertices.Count < 2 ? 0 : closed ? vertices.Count : vertices.Count - 1;
        private Point3d Vertex(int i) => GetPoint3dAt(i % vertices.Count);

        public override double StartParam => 0.0;
        public override double EndParam => SegmentCount;

        /// <summary>
        /// A parameter outside StartParam to EndParam is not refused as in AutoCAD but extends the
        /// first or last segment: with 3 vertices, open, parameter 2 gives the last vertex and 3 a
        /// point one segment further on.
        /// </summary>
        public override Point3d GetPointAtParameter(double value)
        {
            if (vertices.Count == 0) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            int i = Math.Max(0, Math.Min(SegmentCount - 1, (int)Math.Floor(value)));
            if (SegmentCount == 0) return Vertex(0);
            var a = Vertex(i); var b = Vertex(i + 1);
            return a + (b - a) * (value - i);
        }

        protected override double NearestParameter(Point3d point, bool extend)
        {
            double best = 0, bestDist = double.MaxValue;
            for (int i = 0; i < SegmentCount; i++)
            {
                var a = Vertex(i); var ab = Vertex(i + 1) - a;
                double len2 = ab.DotProduct(ab);
                double t = len2 == 0 ? 0 : Math.Max(0, Math.Min(1, (point - a).DotProduct(ab) / len2));
                double d = (a + ab * t).DistanceTo(point);
                if (d < bestDist) { bestDist = d; best = i + t; }
            }
            return best;
        }

        public override Vector3d GetFirstDerivative(double value)
        {
            int i = Math.Max(0, Math.Min(SegmentCount - 1, (int)Math.Floor(value)));
            return Vertex(i + 1) - Vertex(i);
        }

        public override double GetDistanceAtParameter(double value)
        {
            double d = 0;
            for (int i = 0; i < SegmentCount && i < value; i++)
                d += Vertex(i).DistanceTo(Vertex(i + 1)) * Math.Min(1, value - i);
            return d;
        }

        public override double GetParameterAtDistance(double dist)
        {
            for (int i = 0; i < SegmentCount; i++)
            {
                double len = Vertex(i).DistanceTo(Vertex(i + 1));
                if (dist <= len) return i + (len == 0 ? 0 : dist / len);
                dist -= len;
            }
            return SegmentCount;
        }

        /// <summary>
        /// Only X and Y of each moved vertex are kept and Elevation is not changed, so a move along
        /// Z is lost, whereas AutoCAD moves the elevation with it.
        /// </summary>
        public override void TransformBy(Matrix3d transform)
        {
            RecordChange();
            for (int i = 0; i < vertices.Count; i++)
            {
                var p = transform.Transform(GetPoint3dAt(i));
                vertices[i] = new Point2d(p.X, p.Y);
            }
        }

        /// <summary>One polyline parallel to this one at the distance given, to the right of its direction for a
        /// positive distance and to the left for a negative one; neighbouring segments meet where their offsets cross.</summary>
        public override DBObjectCollection GetOffsetCurves(double offsetDist)
        {
            var lines = new List<(Point2d a, Point2d b)>();
            for (int i = 0; i < SegmentCount; i++)
            {
                var a = vertices[i]; var b = vertices[(i + 1) % vertices.Count];
                var n = (b - a).GetNormal();
                var shift = new Vector2d(n.Y, -n.X) * offsetDist;
                lines.Add((a + shift, b + shift));
            }
            var result = new Polyline { elevation = elevation, closed = closed };
            for (int i = 0; i < lines.Count; i++)
            {
                if (i == 0 && !closed) { result.vertices.Add(lines[0].a); continue; }
                var prev = lines[(i - 1 + lines.Count) % lines.Count];
                var cross = new Line2d(prev.a, prev.b).IntersectWith(new Line2d(lines[i].a, lines[i].b));
                result.vertices.Add(cross == null ? lines[i].a : cross[0]);
            }
            if (!closed && lines.Count > 0) result.vertices.Add(lines[lines.Count - 1].b);
            var list = new DBObjectCollection();
            list.Add(result);
            return list;
        }

        internal IEnumerable<(Point3d, Point3d)> Segments()
        {
            for (int i = 0; i < SegmentCount; i++) yield return (Vertex(i), Vertex(i + 1));
        }
    }
}

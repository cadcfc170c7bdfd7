// Plumbing of the Autodesk host stand-in (no host API): the curve measures of a polyline of straight segments
// through its vertex points, for the old-style polylines (Polyline2d, Polyline3d); the parameter counts vertices.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    internal sealed class VertexPath
    {
        private readonly List<Point3d> pts;
        private readonly bool closed;

        public VertexPath(List<Point3d> points, bool closed)
        {
            if (points.Count == 0) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
            pts = points; this.closed = closed;
        }

        public int Segments => pts.Count < 2 ? 0 : closed ? pts.Count : pts.Count - 1;
        private Point3d P(int i) => pts[i % pts.Count];
        private int Seg(double t) => Math.Max(0, Math.Min(Segments - 1, (int)Math.Floor(t)));

        public Point3d PointAt(double t)
        {
            if (Segments == 0) return pts[0];
            int i = Seg(t);
            return P(i) + (P(i + 1) - P(i)) * (t - i);
        }

        public double Nearest(Point3d point)
        {
            double best = 0, bestDist = double.MaxValue;
            for (int i = 0; i < Segments; i++)
            {
                var a = P(i); var ab = P(i + 1) - a;
                double len2 = ab.DotProduct(ab);
                double t = len2 == 0 ? 0 : Math.Max(0, Math.Min(1, (point - a).DotProduct(ab) / len2));
                double d = (a + ab * t).DistanceTo(point);
                if (d < bestDist) { bestDist = d; best = i + t; }
            }
            return best;
        }

        public Vector3d Derivative(double t) => Segments == 0 ? new Vector3d(1, 0, 0) : P(Seg(t) + 1) - P(Seg(t));

        public double DistanceAt(double t)
        {
            double d = 0;
            for (int i = 0; i < Segments && i < t; i++) d += P(i).DistanceTo(P(i + 1)) * Math.Min(1, t - i);
            return d;
        }

        public double ParameterAt(double dist)
        {
            for (int i = 0; i < Segments; i++)
            {
                double len = P(i).DistanceTo(P(i + 1));
                if (dist <= len) return i + (len == 0 ? 0 : dist / len);
                dist -= len;
            }
            return Segments;
        }
    }
}

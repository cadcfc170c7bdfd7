// Stand-in for the host geometry library's curve-curve intersections (Bentley.GeometryNET.CurveCurve): where the line
// strings of two curve vectors cross in plan (arcs, the host's geometry kernel, are not intersected). Each intersection
// is a one-point line string appended to both result vectors, in the same order.
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    public static class CurveCurve
    {
        public static void IntersectionsXY(CurveVector intersectionA, CurveVector intersectionB, CurveVector curveA, CurveVector curveB)
        {
            List<DPoint3d> a = Points(curveA), b = Points(curveB);
            for (int i = 1; i < a.Count; i++)
                for (int j = 1; j < b.Count; j++)
                {
                    DPoint3d pa, pb;
                    if (Cross(a[i - 1], a[i], b[j - 1], b[j], out pa, out pb))
                    {
                        intersectionA.Add(CurvePrimitive.CreateLineString(new[] { pa }));
                        intersectionB.Add(CurvePrimitive.CreateLineString(new[] { pb }));
                    }
                }
        }

        /// <summary>The intersection of that index as a point on each curve (its fraction along its own segment's
        /// primitive is not kept: 0); false when there is none.</summary>
        public static bool IsSinglePointPair(CurveVector intersectionA, CurveVector intersectionB, uint index,
            out double fractionA, out DPoint3d pointA, out double fractionB, out DPoint3d pointB)
        {
            fractionA = fractionB = 0;
            pointA = pointB = DPoint3d.Zero;
            if (index >= intersectionA.Count || index >= intersectionB.Count)
                return false;
            List<DPoint3d> a = new List<DPoint3d>(), b = new List<DPoint3d>();
            if (!intersectionA[(int)index].TryGetLineString(a) || !intersectionB[(int)index].TryGetLineString(b) || a.Count != 1 || b.Count != 1)
                return false;
            pointA = a[0];
            pointB = b[0];
            return true;
        }

        private static List<DPoint3d> Points(CurveVector curve)
        {
            List<DPoint3d> points = new List<DPoint3d>();
            if (curve != null)
                foreach (CurvePrimitive primitive in curve)
                    primitive.TryGetLineString(points);
            return points;
        }

        /// <summary>Where segments p1-p2 and q1-q2 cross in plan: the point on each (their heights on their own segment).</summary>
        private static bool Cross(DPoint3d p1, DPoint3d p2, DPoint3d q1, DPoint3d q2, out DPoint3d onP, out DPoint3d onQ)
        {
            onP = onQ = DPoint3d.Zero;
            double rx = p2.X - p1.X, ry = p2.Y - p1.Y, sx = q2.X - q1.X, sy = q2.Y - q1.Y;
            double denominator = rx * sy - ry * sx;
            if (denominator == 0)
                return false;
            double t = ((q1.X - p1.X) * sy - (q1.Y - p1.Y) * sx) / denominator;
            double u = ((q1.X - p1.X) * ry - (q1.Y - p1.Y) * rx) / denominator;
            if (t < 0 || t > 1 || u < 0 || u > 1)
                return false;
            onP = new DPoint3d(p1.X + t * rx, p1.Y + t * ry, p1.Z + t * (p2.Z - p1.Z));
            onQ = new DPoint3d(q1.X + u * sx, q1.Y + u * sy, q1.Z + u * (q2.Z - q1.Z));
            return true;
        }
    }
}

// The civil geometry's plan convex hull (Bentley.RalmeNo.Geometry.ConvexHull).
using System.Collections.Generic;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Geometry
{
    /// <summary>
    /// The smallest convex polygon holding a set of plan points.
    /// </summary>
    public static class ConvexHull
    {
        /// <summary>
        /// The hull's corners counter-clockwise from the lowest-leftmost point, the loop not closed; points on the hull's
        /// edges between corners are left out. Fewer than three distinct points come back as they are (distinct, sorted).
        /// </summary>
        public static IEnumerable<DPoint2d> Calculate(IEnumerable<DPoint2d> points)
        {
            var sorted = new List<DPoint2d>(points);
            sorted.Sort((a, b) => a.X != b.X ? a.X.CompareTo(b.X) : a.Y.CompareTo(b.Y));
            var unique = new List<DPoint2d>();
            foreach (DPoint2d point in sorted)
                if (unique.Count == 0 || unique[unique.Count - 1].X != point.X || unique[unique.Count - 1].Y != point.Y)
                    unique.Add(point);
            if (unique.Count < 3)
                return unique;

            // Andrew's monotone chain: the lower chain left to right, then the upper chain right to left.
            var hull = new List<DPoint2d>();
            for (int pass = 0; pass < 2; pass++)
            {
                int chainStart = hull.Count;
                for (int k = 0; k < unique.Count; k++)
                {
                    DPoint2d point = unique[pass == 0 ? k : unique.Count - 1 - k];
                    while (hull.Count >= chainStart + 2 && Cross(hull[hull.Count - 2], hull[hull.Count - 1], point) <= 0)
                        hull.RemoveAt(hull.Count - 1);
                    hull.Add(point);
                }
                hull.RemoveAt(hull.Count - 1);
            }
            return hull;
        }

        private static double Cross(DPoint2d origin, DPoint2d a, DPoint2d b)
        {
            return (a.X - origin.X) * (b.Y - origin.Y) - (a.Y - origin.Y) * (b.X - origin.X);
        }
    }
}

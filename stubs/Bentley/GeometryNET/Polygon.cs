// Stand-in for the host geometry library's polygon (Bentley.GeometryNET.Polygon): a closed outline in plan, and where
// a point lies against it.
using System;
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    public class Polygon
    {
        private readonly List<DPoint3d> points;

        public Polygon(IEnumerable<DPoint3d> points)
        {
            this.points = new List<DPoint3d>(points);
        }

        /// <summary>In, Out, or On the outline (within 1e-9), by the even-odd rule in plan.</summary>
        public CurveVector.InOutClassification PointInOnOutXY(DPoint3d point)
        {
            bool inside = false;
            for (int i = 0, j = points.Count - 1; i < points.Count; j = i++)
            {
                DPoint3d a = points[j], b = points[i];
                double dx = b.X - a.X, dy = b.Y - a.Y, length = dx * dx + dy * dy;
                double t = length == 0 ? 0 : Math.Max(0, Math.Min(1, ((point.X - a.X) * dx + (point.Y - a.Y) * dy) / length));
                double ex = a.X + t * dx - point.X, ey = a.Y + t * dy - point.Y;
                if (Math.Sqrt(ex * ex + ey * ey) < 1e-9)
                    return CurveVector.InOutClassification.On;
                if ((a.Y > point.Y) != (b.Y > point.Y) && point.X < a.X + (point.Y - a.Y) / (b.Y - a.Y) * (b.X - a.X))
                    inside = !inside;
            }
            return inside ? CurveVector.InOutClassification.In : CurveVector.InOutClassification.Out;
        }
    }
}

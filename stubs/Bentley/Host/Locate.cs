// Stand-in for the host's element locate: the element of the active model nearest a point in plan (its segments, or
// for an arc its circle, for a cell its range), within the locate tolerance of half a master unit.
using System;
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.Host
{
    internal static class Locate
    {
        public static ElementData Nearest(DPoint3d point)
        {
            ModelData model = HostRuntime.ActiveModel;
            if (model == null) return null;
            double tolerance = 0.5 * model.UorPerMaster;
            return model.Elements.Select(e => new { Element = e, Distance = Distance(e, point) })
                .Where(c => c.Distance <= tolerance).OrderBy(c => c.Distance).Select(c => c.Element).FirstOrDefault();
        }

        private static double Distance(ElementData element, DPoint3d p)
        {
            if (element.Points.Count == 0) return double.MaxValue;
            if (element.Type == "Cell")
                return Cells.Distance(element, p);
            if (element.Type == "Arc")
            {
                DPoint3d c = element.Points[0];
                return Math.Abs(Math.Sqrt((p.X - c.X) * (p.X - c.X) + (p.Y - c.Y) * (p.Y - c.Y)) - element.Number("Radius1"));
            }
            if (element.Points.Count == 1)
                return Segment(p, element.Points[0], element.Points[0]);
            double best = double.MaxValue;
            for (int i = 1; i < element.Points.Count; i++)
                best = Math.Min(best, Segment(p, element.Points[i - 1], element.Points[i]));
            return best;
        }

        private static double Segment(DPoint3d p, DPoint3d a, DPoint3d b)
        {
            double dx = b.X - a.X, dy = b.Y - a.Y, length = dx * dx + dy * dy;
            double t = length == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / length));
            double x = a.X + t * dx - p.X, y = a.Y + t * dy - p.Y;
            return Math.Sqrt(x * x + y * y);
        }
    }
}

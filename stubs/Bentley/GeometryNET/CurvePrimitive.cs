// Stand-in for the host geometry library's curve primitive (Bentley.GeometryNET): a line string (a line is one with two
// points) or an elliptic arc, with its length.
using System.Collections.Generic;
using System.Linq;

namespace Bentley.GeometryNET
{
    public class CurvePrimitive
    {
        private readonly List<DPoint3d> points;
        private readonly DEllipse3d? arc;

        private CurvePrimitive(List<DPoint3d> points, DEllipse3d? arc)
        {
            this.points = points;
            this.arc = arc;
        }

        public static CurvePrimitive CreateLineString(IList<DPoint3d> points)
        {
            return new CurvePrimitive(points.ToList(), null);
        }

        public static CurvePrimitive CreateArc(DEllipse3d arc)
        {
            return new CurvePrimitive(null, arc);
        }

        public bool Length(out double length)
        {
            if (arc.HasValue)
                length = arc.Value.ArcLength();
            else
            {
                length = 0;
                for (int i = 1; i < points.Count; i++)
                    length += points[i - 1].Distance(points[i]);
            }
            return true;
        }
    }
}

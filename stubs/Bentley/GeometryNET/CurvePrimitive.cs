// Stand-in for the host geometry library's curve primitive (Bentley.GeometryNET): a line string (a line is one with two
// points) or an elliptic arc, with its length.
using System.Collections.Generic;
using System.Linq;

namespace Bentley.GeometryNET
{
    public partial class CurvePrimitive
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
            if (m_child != null)
                length = m_child.SumOfLengths();
            else if (arc.HasValue)
                length = arc.Value.ArcLength();
            else
            {
                length = 0;
                for (int i = 1; i < points.Count; i++)
                    length += points[i - 1].Distance(points[i]);
            }
            return true;
        }

        /// <summary>The kinds of curve primitive.</summary>
        public enum CurvePrimitiveType
        {
            Invalid = 0,
            Line = 1,
            LineString = 2,
            Arc = 3,
            ChildCurveVector = 4,
        }

        public CurvePrimitiveType GetCurvePrimitiveType()
        {
            if (m_child != null)
                return CurvePrimitiveType.ChildCurveVector;
            if (arc.HasValue)
                return CurvePrimitiveType.Arc;
            return points.Count == 2 ? CurvePrimitiveType.Line : CurvePrimitiveType.LineString;
        }

        /// <summary>Adds a line string's points to the list; false for an arc or a child vector.</summary>
        public bool TryGetLineString(IList<DPoint3d> linestring)
        {
            if (arc.HasValue || m_child != null)
                return false;
            foreach (DPoint3d point in points)
                linestring.Add(point);
            return true;
        }

        public CurvePrimitive Clone()
        {
            var copy = new CurvePrimitive(points == null ? null : new List<DPoint3d>(points), arc);
            if (m_child != null)
            {
                copy.m_child = CurveVector.Create(m_child.GetBoundaryType());
                foreach (CurvePrimitive primitive in m_child)
                    copy.m_child.Add(primitive.Clone());
            }
            return copy;
        }

        /// <summary>The point at the fraction of a line string's length; false for an arc (the host's arc evaluation is not rebuilt).</summary>
        public bool FractionToPoint(double fraction, out DPoint3d point)
        {
            point = DPoint3d.Zero;
            // An arc gives false and the zero point in this stub, whereas the host geometry
            // library evaluates points on arcs.
            if (arc.HasValue || points.Count == 0)
                return false;
            Length(out double length);
            double target = fraction * length, walked = 0;
            for (int i = 1; i < points.Count; i++)
            {
                double segment = points[i - 1].Distance(points[i]);
                if (walked + segment >= target && segment > 0)
                {
                    double t = (target - walked) / segment;
                    point = new DPoint3d(points[i - 1].X + t * (points[i].X - points[i - 1].X),
                        points[i - 1].Y + t * (points[i].Y - points[i - 1].Y), points[i - 1].Z + t * (points[i].Z - points[i - 1].Z));
                    return true;
                }
                walked += segment;
            }
            point = points[points.Count - 1];
            return true;
        }

        /// <summary>A copy with the points transformed (an arc is the host's and is not transformed here).</summary>
        internal CurvePrimitive Transformed(DTransform3d transform)
        {
            if (m_child != null)
            {
                var child = CurveVector.Create(m_child.GetBoundaryType());
                child.AddRange(m_child);
                child.Transform(transform);
                return new CurvePrimitive(new List<DPoint3d>(), null) { m_child = child };
            }
            if (arc.HasValue)
                throw new System.NotSupportedException("Transforming an arc is the host geometry kernel, which the stand-in does not rebuild.");
            return new CurvePrimitive(points.Select(point => transform.Multiply(point)).ToList(), null);
        }

        public bool GetStartEnd(out DPoint3d start, out DPoint3d end)
        {
            bool ok = FractionToPoint(0, out start);
            return FractionToPoint(1, out end) && ok;
        }
    }
}

// Stand-in for the host geometry library's curve vector (Bentley.GeometryNET.CurveVector), continued: its range, start
// and end, whether it bounds a region, and a region's centroid, normal and area, measured on its line strings (arcs are
// the host's geometry kernel, which the stand-in does not evaluate: they add no points).
using System.Collections.Generic;
using System.Linq;

namespace Bentley.GeometryNET
{
    public partial class CurveVector
    {
        private List<DPoint3d> LinePoints()
        {
            List<DPoint3d> points = new List<DPoint3d>();
            foreach (CurvePrimitive primitive in this)
                primitive.TryGetLineString(points);
            return points;
        }

        public bool GetRange(out DRange3d range)
        {
            List<DPoint3d> points = LinePoints();
            range = new DRange3d();
            if (points.Count == 0)
                return false;
            range.Low = new DPoint3d(points.Min(p => p.X), points.Min(p => p.Y), points.Min(p => p.Z));
            range.High = new DPoint3d(points.Max(p => p.X), points.Max(p => p.Y), points.Max(p => p.Z));
            return true;
        }

        /// <summary>Whether the vector bounds a region (an outer or inner loop).</summary>
        public bool IsClosedPath
        {
            get { return m_boundaryType == BoundaryType.Outer || m_boundaryType == BoundaryType.Inner; }
        }

        /// <summary>The first primitive's start and the last one's end.</summary>
        public bool GetStartEnd(out DPoint3d start, out DPoint3d end)
        {
            start = end = DPoint3d.Zero;
            if (Count == 0)
                return false;
            DPoint3d unused;
            return this[0].GetStartEnd(out start, out unused) & this[Count - 1].GetStartEnd(out unused, out end);
        }

        public bool GetStartPoint(out DPoint3d start)
        {
            DPoint3d end;
            return GetStartEnd(out start, out end);
        }

        /// <summary>A plan region's centroid, its normal (up when its loop runs counter-clockwise) and its area; false
        /// when it bounds no region.</summary>
        public bool CentroidNormalArea(out DPoint3d centroid, out DVector3d normal, out double area)
        {
            centroid = DPoint3d.Zero;
            normal = new DVector3d(0, 0, 1);
            area = 0;
            List<DPoint3d> ring = LinePoints();
            if (!IsClosedPath || ring.Count < 3)
                return false;
            double twiceArea = 0, cx = 0, cy = 0;
            for (int i = 0, j = ring.Count - 1; i < ring.Count; j = i++)
            {
                double cross = ring[j].X * ring[i].Y - ring[i].X * ring[j].Y;
                twiceArea += cross;
                cx += (ring[j].X + ring[i].X) * cross;
                cy += (ring[j].Y + ring[i].Y) * cross;
            }
            if (twiceArea == 0)
                return false;
            centroid = new DPoint3d(cx / (3 * twiceArea), cy / (3 * twiceArea), ring.Average(p => p.Z));
            normal = new DVector3d(0, 0, twiceArea > 0 ? 1 : -1);
            area = System.Math.Abs(twiceArea) / 2;
            return true;
        }
    }
}

// Stand-in for the host geometry library's curve vector (Bentley.GeometryNET): a chain of curve primitives, and the
// in/out/on classification of a point against a region.
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    public partial class CurveVector : List<CurvePrimitive>, CurveVectorIList, System.IDisposable
    {
        public CurveVector()
        {
        }

        public CurveVector(BoundaryType boundaryType)
        {
            m_boundaryType = boundaryType;
        }

        public void Dispose()
        {
        }

        /// <summary>The pieces of this chain inside the region: the host's region-splitting kernel, not rebuilt (refuses).</summary>
        public bool AppendSplitCurvesByRegion(CurveVector region, CurveVector insideCollector, CurveVector outsideCollector, CurveVector onCollector)
        {
            throw new System.NotSupportedException("the host's curve-region splitting kernel is not rebuilt");
        }

        /// <summary>Where a point lies against a closed region.</summary>
        public enum InOutClassification
        {
            Unknown = 0,
            In = 1,
            Out = 2,
            On = 3,
        }

        /// <summary>The curve vector a native handle stands for (the stand-in's handles are GC handles of the managed object).</summary>
        public static CurveVector CreateFromNative(System.IntPtr native)
        {
            return native == System.IntPtr.Zero ? null : (CurveVector)System.Runtime.InteropServices.GCHandle.FromIntPtr(native).Target;
        }

        public double SumOfLengths()
        {
            double sum = 0;
            foreach (CurvePrimitive primitive in this)
            {
                double length;
                if (primitive.Length(out length))
                    sum += length;
            }
            return sum;
        }

        /// <summary>How the primitives bound a region.</summary>
        public enum BoundaryType
        {
            None = 0,
            Open = 1,
            Outer = 2,
            Inner = 3,
            ParityRegion = 4,
            UnionRegion = 5,
            Closed = Outer,
        }

        public BoundaryType GetBoundaryType()
        {
            return m_boundaryType;
        }

        private BoundaryType m_boundaryType = BoundaryType.None;

        public static CurveVector Create(BoundaryType boundaryType)
        {
            return new CurveVector { m_boundaryType = boundaryType };
        }

        /// <summary>One line string through the points (closed back to the first point for a region).</summary>
        public static CurveVector CreateLinear(IList<DPoint3d> points, BoundaryType boundaryType, bool forceXYOrientation)
        {
            var closed = new List<DPoint3d>(points);
            if (boundaryType != BoundaryType.Open && closed.Count > 0 && !closed[0].Equals(closed[closed.Count - 1]))
                closed.Add(closed[0]);
            var vector = Create(boundaryType);
            vector.Add(CurvePrimitive.CreateLineString(closed));
            return vector;
        }

        /// <summary>Where the point lies in plan against the region its line strings bound (even-odd).</summary>
        public InOutClassification PointInOnOutXY(DPoint3d point)
        {
            bool inside = false;
            foreach (var primitive in this)
            {
                var ring = new List<DPoint3d>();
                if (!primitive.TryGetLineString(ring))
                    return InOutClassification.Unknown;
                for (int i = 0, j = ring.Count - 1; i < ring.Count; j = i++)
                {
                    new DSegment3d(ring[j], ring[i]).ClosestFractionAndPointXY(point, false, out _, out DPoint3d onEdge);
                    if (onEdge.DistanceXY(point) < 1e-12)
                        return InOutClassification.On;
                    if ((ring[i].Y > point.Y) != (ring[j].Y > point.Y) &&
                        point.X < (ring[j].X - ring[i].X) * (point.Y - ring[i].Y) / (ring[j].Y - ring[i].Y) + ring[i].X)
                        inside = !inside;
                }
            }
            return inside ? InOutClassification.In : InOutClassification.Out;
        }

        /// <summary>The point of the line strings nearest the given point in plan.</summary>
        public CurveLocationDetail ClosestPointBoundedXY(DPoint3d point)
        {
            DPoint3d best = point;
            double bestDistance = double.MaxValue;
            foreach (var primitive in this)
            {
                var line = new List<DPoint3d>();
                if (!primitive.TryGetLineString(line))
                    continue;
                for (int i = 1; i < line.Count; i++)
                {
                    new DSegment3d(line[i - 1], line[i]).ClosestFractionAndPointXY(point, false, out _, out DPoint3d candidate);
                    double distance = candidate.DistanceXY(point);
                    if (distance < bestDistance)
                    {
                        bestDistance = distance;
                        best = candidate;
                    }
                }
            }
            return bestDistance == double.MaxValue ? null : new CurveLocationDetail(best);
        }

        /// <summary>The primitives split where they cross the given curves: the host geometry kernel, not rebuilt.</summary>
        public CurveVector CloneWithSplits(CurveVector splitters)
        {
            throw new System.NotSupportedException("CurveVector.CloneWithSplits is the host geometry kernel, which the stand-in does not rebuild.");
        }

        public CurvePrimitive GetPrimitive(int index)
        {
            return index >= 0 && index < Count ? this[index] : null;
        }

        /// <summary>Transforms every primitive in place.</summary>
        public void Transform(DTransform3d transform)
        {
            for (int i = 0; i < Count; i++)
                this[i] = this[i].Transformed(transform);
        }
    }
}

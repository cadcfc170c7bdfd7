// Stand-in for the host geometry library's members the civil geometry model (009) calls on curves: a primitive that
// holds a child curve vector (the loops of union and parity regions), a line primitive read as a segment, region
// kinds, adjacent line strings joined, a linear vector with the default orientation, and mesh polygons and copies
// (extension members).
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    public partial class CurvePrimitive
    {
        private CurveVector m_child;

        /// <summary>A primitive holding the source's primitives as its child vector (the source is left empty).</summary>
        public static CurvePrimitive CreateChildCurveVectorSwapFromSource(CurveVector source)
        {
            var child = CurveVector.Create(source.GetBoundaryType());
            child.AddRange(source);
            source.Clear();
            return new CurvePrimitive(new List<DPoint3d>(), null) { m_child = child };
        }

        /// <summary>The child vector; null for a line string or an arc.</summary>
        public CurveVector GetChildCurveVector()
        {
            return m_child;
        }

        /// <summary>The segment of a two-point line string; false otherwise.</summary>
        public bool TryGetLine(ref DSegment3d segment)
        {
            if (m_child != null || arc.HasValue || points.Count != 2)
                return false;
            segment = new DSegment3d(points[0], points[1]);
            return true;
        }
    }

    public partial class CurveVector
    {
        public bool IsUnionRegion
        {
            get { return GetBoundaryType() == BoundaryType.UnionRegion; }
        }

        public bool IsParityRegion
        {
            get { return GetBoundaryType() == BoundaryType.ParityRegion; }
        }

        /// <summary>Joins each line string with the next one where it starts at the previous one's end (in place).</summary>
        public void ConsolidateAdjacentPrimitives()
        {
            for (int i = Count - 1; i > 0; i--)
            {
                var previous = new List<DPoint3d>();
                var next = new List<DPoint3d>();
                if (!this[i - 1].TryGetLineString(previous) || !this[i].TryGetLineString(next) || previous.Count == 0 || next.Count == 0
                    || previous[previous.Count - 1].Distance(next[0]) > 1.0e-10)
                    continue;
                previous.AddRange(next.GetRange(1, next.Count - 1));
                this[i - 1] = CurvePrimitive.CreateLineString(previous);
                RemoveAt(i);
            }
        }

        /// <summary>One line string through the points, without forcing the XY orientation.</summary>
        public static CurveVector CreateLinear(IList<DPoint3d> points, BoundaryType boundaryType)
        {
            return CreateLinear(points, boundaryType, false);
        }
    }

    public static class PolyfaceHeaderMembers
    {
        extension(PolyfaceHeader mesh)
        {
            /// <summary>Adds a facet through the points (normals and parameters are not kept by the stand-in).</summary>
            public void AddPolygon(IList<DPoint3d> points, IList<DVector3d> normals = null, IList<DPoint2d> parameters = null)
            {
                mesh.AddFacet(points);
            }

            /// <summary>A copy of the mesh's points and facets.</summary>
            public PolyfaceHeader Clone()
            {
                PolyfaceHeader copy = PolyfaceHeader.New();
                mesh.CopyTo(copy);
                return copy;
            }
        }
    }
}

// Stand-in for the host geometry library's indexed view of a mesh (Bentley.GeometryNET.PolyfaceHeader.PointIndex and
// NumberPerFace, with the DPoint3dCollection/Int32Collection lists they come as), for 009_BentleyRalmeNoGeometryModel's
// corridor mesh dump. Indices are one-based; faces of one size are blocked by that size, else each face ends with a 0
// and NumberPerFace is 1, as in the host's variable-size layout.
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    /// <summary>A list of points as the host's mesh hands them.</summary>
    public class DPoint3dCollection : List<DPoint3d>
    {
    }

    /// <summary>A list of integers as the host's mesh hands them.</summary>
    public class Int32Collection : List<int>
    {
    }

    public partial class PolyfaceHeader
    {
        /// <summary>The size of every face when all faces have the same size (3 or more), else 1 (zero-terminated faces).</summary>
        public uint NumberPerFace
        {
            get
            {
                if (m_facets.Count == 0)
                    return 1;
                int size = m_facets[0].Length;
                foreach (int[] facet in m_facets)
                    if (facet.Length != size)
                        return 1;
                return size >= 3 ? (uint)size : 1;
            }
        }

        /// <summary>The one-based point indices of the faces, in the layout NumberPerFace names.</summary>
        public IEnumerable<int> PointIndex
        {
            get
            {
                var indices = new Int32Collection();
                bool terminated = NumberPerFace == 1;
                foreach (int[] facet in m_facets)
                {
                    foreach (int index in facet)
                        indices.Add(index + 1);
                    if (terminated)
                        indices.Add(0);
                }
                return indices;
            }
        }
    }
}

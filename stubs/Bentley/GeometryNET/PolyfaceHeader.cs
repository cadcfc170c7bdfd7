// Stand-in for the host geometry library's indexed mesh (Bentley.GeometryNET.PolyfaceHeader).

namespace Bentley.GeometryNET
{
    public partial class PolyfaceHeader
    {
        /// <summary>Which sides of a single-sheet cut/fill are kept.</summary>
        public enum ComputeSingleSheetOption
        {
            CutAndFill = 0,
            CutOnly = 1,
            FillOnly = 2,
            CutBelowFillAbove = 3,
        }

        /// <summary>The mesh a native handle stands for (the stand-in's handles are GC handles of the managed object).</summary>
        public static PolyfaceHeader CreateFromNative(System.IntPtr native)
        {
            return native == System.IntPtr.Zero ? null : (PolyfaceHeader)System.Runtime.InteropServices.GCHandle.FromIntPtr(native).Target;
        }

        /// <summary>How ReverseIndexesAllFaces treats the sign of the indices (the stand-in keeps no hidden-edge signs).</summary>
        public enum IndexAction
        {
            None = 0,
            ForcePositive = 1,
            Negate = 2,
        }

        // The stand-in's own data: the points and, for each facet, the indices of its points (counter-clockwise seen
        // from its front). The host's mesh kernels (clipping, cut/fill, visibility, draping) are not rebuilt.
        private readonly System.Collections.Generic.List<DPoint3d> m_points = new DPoint3dCollection();
        private readonly System.Collections.Generic.List<int[]> m_facets = new System.Collections.Generic.List<int[]>();

        public static PolyfaceHeader New()
        {
            return new PolyfaceHeader();
        }

        /// <summary>The mesh's points.</summary>
        public System.Collections.Generic.IEnumerable<DPoint3d> Point
        {
            get { return m_points; }
        }

        /// <summary>Adds a facet through the points (each point added to the mesh).</summary>
        internal void AddFacet(System.Collections.Generic.IEnumerable<DPoint3d> points)
        {
            var indices = new System.Collections.Generic.List<int>();
            foreach (DPoint3d point in points)
            {
                indices.Add(m_points.Count);
                m_points.Add(point);
            }
            m_facets.Add(indices.ToArray());
        }

        public bool HasFacets
        {
            get { return m_facets.Count > 0; }
        }

        public uint FacetCount
        {
            get { return (uint)m_facets.Count; }
        }

        public void CopyTo(PolyfaceHeader other)
        {
            other.m_points.Clear();
            other.m_points.AddRange(m_points);
            other.m_facets.Clear();
            foreach (var facet in m_facets)
                other.m_facets.Add((int[])facet.Clone());
        }

        /// <summary>
        /// Dispose has an empty body in this stub, since the mesh here is only managed lists that
        /// the garbage collector reclaims; the library's PolyfaceHeader releases the native mesh it
        /// wraps when disposed.
        /// </summary>
        public void Dispose()
        {
        }

        /// <summary>
        /// This stub ignores reverseIndicesIfMirrored and only multiplies each point, so a
        /// mirroring transform leaves every facet's index order as it was; the library's Transform,
        /// given true, reverses each face's indices when the transform mirrors, so faces keep
        /// facing outward.
        /// </summary>
        public void Transform(ref DTransform3d transform, bool reverseIndicesIfMirrored)
        {
            for (int i = 0; i < m_points.Count; i++)
                m_points[i] = transform.Multiply(m_points[i]);
        }

        public DRange3d PointRange()
        {
            return DRange3d.FromPoints(m_points.ToArray());
        }

        /// <summary>Splits every facet of more than three points into a fan of triangles.</summary>
        public void Triangulate()
        {
            var triangles = new System.Collections.Generic.List<int[]>();
            foreach (var facet in m_facets)
                for (int i = 1; i + 1 < facet.Length; i++)
                    triangles.Add(new[] { facet[0], facet[i], facet[i + 1] });
            m_facets.Clear();
            m_facets.AddRange(triangles);
        }

        public void ReverseIndexesAllFaces(bool negateNormals, bool flipMarked, bool flipUnMarked, IndexAction action)
        {
            foreach (var facet in m_facets)
                System.Array.Reverse(facet);
        }

        /// <summary>Drops the points no facet uses.</summary>
        public void Compress()
        {
            var map = new System.Collections.Generic.Dictionary<int, int>();
            var points = new System.Collections.Generic.List<DPoint3d>();
            foreach (var facet in m_facets)
                for (int i = 0; i < facet.Length; i++)
                {
                    if (!map.TryGetValue(facet[i], out int index))
                    {
                        index = points.Count;
                        points.Add(m_points[facet[i]]);
                        map[facet[i]] = index;
                    }
                    facet[i] = index;
                }
            m_points.Clear();
            m_points.AddRange(points);
        }

        /// <summary>True if every edge is shared by exactly two facets (the mesh encloses a volume).</summary>
        public bool IsClosedByEdgePairing
        {
            get
            {
                var edges = new System.Collections.Generic.Dictionary<long, int>();
                foreach (var facet in m_facets)
                    for (int i = 0; i < facet.Length; i++)
                    {
                        int a = facet[i], b = facet[(i + 1) % facet.Length];
                        long key = ((long)System.Math.Min(a, b) << 32) | (uint)System.Math.Max(a, b);
                        edges[key] = edges.TryGetValue(key, out int count) ? count + 1 : 1;
                    }
                foreach (var count in edges.Values)
                    if (count != 2)
                        return false;
                return HasFacets;
            }
        }

        /// <summary>Area and centroid of the facets; the principal axes and moments are the host kernel's (not rebuilt).</summary>
        public bool ComputePrincipalAreaMoments(out double area, out DPoint3d centroid, out DMatrix3d axes, out DVector3d momentxyz)
        {
            area = 0;
            double x = 0, y = 0, z = 0;
            foreach (var facet in m_facets)
                for (int i = 1; i + 1 < facet.Length; i++)
                {
                    DPoint3d p0 = m_points[facet[0]], p1 = m_points[facet[i]], p2 = m_points[facet[i + 1]];
                    DVector3d cross = new DVector3d(p0, p1).CrossProduct(new DVector3d(p0, p2));
                    double a = cross.Magnitude / 2;
                    area += a;
                    x += a * (p0.X + p1.X + p2.X) / 3;
                    y += a * (p0.Y + p1.Y + p2.Y) / 3;
                    z += a * (p0.Z + p1.Z + p2.Z) / 3;
                }
            centroid = area > 0 ? new DPoint3d(x / area, y / area, z / area) : DPoint3d.Zero;
            axes = DMatrix3d.Identity;
            momentxyz = new DVector3d(0, 0, 0);
            return area > 0;
        }

        /// <summary>
        /// Volume and centroid of the closed mesh (signed tetrahedra from the origin); with missing side facets allowed
        /// the volume is taken as it comes. The principal axes and moments are the host kernel's (not rebuilt).
        /// </summary>
        public bool ComputePrincipalMomentsAllowMissingSideFacets(out double volume, out DPoint3d centroid, out DMatrix3d axes,
            out DVector3d momentxyz, bool forcePositiveVolume, double relativeTolerance)
        {
            volume = 0;
            double x = 0, y = 0, z = 0;
            foreach (var facet in m_facets)
                for (int i = 1; i + 1 < facet.Length; i++)
                {
                    DPoint3d p0 = m_points[facet[0]], p1 = m_points[facet[i]], p2 = m_points[facet[i + 1]];
                    double v = (p0.X * (p1.Y * p2.Z - p1.Z * p2.Y) - p0.Y * (p1.X * p2.Z - p1.Z * p2.X)
                        + p0.Z * (p1.X * p2.Y - p1.Y * p2.X)) / 6;
                    volume += v;
                    x += v * (p0.X + p1.X + p2.X) / 4;
                    y += v * (p0.Y + p1.Y + p2.Y) / 4;
                    z += v * (p0.Z + p1.Z + p2.Z) / 4;
                }
            centroid = volume != 0 ? new DPoint3d(x / volume, y / volume, z / volume) : DPoint3d.Zero;
            if (forcePositiveVolume)
                volume = System.Math.Abs(volume);
            axes = DMatrix3d.Identity;
            momentxyz = new DVector3d(0, 0, 0);
            return volume != 0;
        }

        /// <summary>Facet counts and areas split by the sign of the facet normal against the vector.</summary>
        public void SumDirectedAreas(DVector3d vectorToEye, out ulong numPositive, out ulong numNegative, out ulong numPerpendicular,
            out double totalArea, out double perpendicularArea, out double positiveProjectedArea, out double negativeProjectedArea,
            out double maxSlopeRadians)
        {
            numPositive = numNegative = numPerpendicular = 0;
            totalArea = perpendicularArea = positiveProjectedArea = negativeProjectedArea = maxSlopeRadians = 0;
            vectorToEye.NormalizeInPlace();
            foreach (var facet in m_facets)
                for (int i = 1; i + 1 < facet.Length; i++)
                {
                    DPoint3d p0 = m_points[facet[0]], p1 = m_points[facet[i]], p2 = m_points[facet[i + 1]];
                    DVector3d normal = new DVector3d(p0, p1).CrossProduct(new DVector3d(p0, p2));
                    double area = normal.Magnitude / 2;
                    double projected = (normal.X * vectorToEye.X + normal.Y * vectorToEye.Y + normal.Z * vectorToEye.Z) / 2;
                    totalArea += area;
                    if (projected > 0) { numPositive++; positiveProjectedArea += projected; }
                    else if (projected < 0) { numNegative++; negativeProjectedArea -= projected; }
                    else { numPerpendicular++; perpendicularArea += area; }
                    if (area > 0)
                        maxSlopeRadians = System.Math.Max(maxSlopeRadians, System.Math.Acos(System.Math.Min(1, System.Math.Abs(projected) / area)));
                }
        }

        /// <summary>One mesh of all the given meshes' facets (the host's T-vertex fixup is not rebuilt).</summary>
        public static PolyfaceHeader CloneWithTVertexFixup(System.Collections.Generic.IList<PolyfaceHeader> meshes)
        {
            var result = new PolyfaceHeader();
            foreach (var mesh in meshes)
            {
                int offset = result.m_points.Count;
                result.m_points.AddRange(mesh.m_points);
                foreach (var facet in mesh.m_facets)
                    result.m_facets.Add(System.Array.ConvertAll(facet, index => index + offset));
            }
            return result;
        }

        /// <summary>A copy without the facets that repeat another facet's points (in any order or direction).</summary>
        public static PolyfaceHeader RemoveDuplicateFaces(PolyfaceHeader mesh, bool keepOne)
        {
            var result = new PolyfaceHeader();
            result.m_points.AddRange(mesh.m_points);
            var seen = new System.Collections.Generic.Dictionary<string, int>();
            foreach (var facet in mesh.m_facets)
            {
                var sorted = (int[])facet.Clone();
                System.Array.Sort(sorted);
                string key = string.Join(",", sorted);
                seen[key] = seen.TryGetValue(key, out int count) ? count + 1 : 1;
            }
            var kept = new System.Collections.Generic.HashSet<string>();
            foreach (var facet in mesh.m_facets)
            {
                var sorted = (int[])facet.Clone();
                System.Array.Sort(sorted);
                string key = string.Join(",", sorted);
                if (seen[key] == 1 || (keepOne && kept.Add(key)))
                    result.m_facets.Add((int[])facet.Clone());
            }
            return result;
        }

        /// <summary>The stand-in keeps no edge visibility, so there is nothing to mark.</summary>
        public void MarkDiagonalEdgesInvisible(double smoothAngle)
        {
        }

        public System.Collections.Generic.IEnumerable<CurvePrimitive> ExtractBoundaryStrings(out int numLoops, out int numEdges)
        {
            throw HostKernel("ExtractBoundaryStrings");
        }

        public CurveVector DrapeLinestring(System.Collections.Generic.IList<DPoint3d> points, DVector3d direction)
        {
            throw HostKernel("DrapeLinestring");
        }

        public static PolyfaceHeader VisibleParts(System.Collections.Generic.IList<PolyfaceHeader> meshes, DVector3d vectorToEye)
        {
            throw HostKernel("VisibleParts");
        }

        public static void SweptPolygonClipPolyface(PolyfaceHeader mesh, System.Collections.Generic.IList<DPoint3d> region, DVector3d sweepDirection, bool constructCutPlaneFacets, out PolyfaceHeader inside, out PolyfaceHeader outside)
        {
            throw HostKernel("SweptPolygonClipPolyface");
        }

        public static void SweptPolygonClipPolyface(PolyfaceHeader mesh, System.Collections.Generic.IList<DPoint3d> region, DVector3d sweepDirection, bool constructCutPlaneFacets, out PolyfaceHeader inside)
        {
            throw HostKernel("SweptPolygonClipPolyface");
        }

        public static void ComputeSingleSheetCutFill(PolyfaceHeader dtm, PolyfaceHeader road, out PolyfaceHeader cutMesh, out PolyfaceHeader fillMesh, ComputeSingleSheetOption option)
        {
            throw HostKernel("ComputeSingleSheetCutFill");
        }

        private static System.NotSupportedException HostKernel(string name)
        {
            return new System.NotSupportedException("PolyfaceHeader." + name + " is the host geometry kernel, which the stand-in does not rebuild.");
        }
    }
}

// Stand-in for the host geometry library's mesh visitor (Bentley.GeometryNET.PolyfaceVisitor) that the civil geometry
// model (009) walks meshes with: face by face over the stand-in mesh's own facets (its points, with the first point
// repeated NumberWrap times) and their mesh indices, the face's edge count, its centroid, normal and area, and the faces a
// ray passes through.
using System;
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    public partial class PolyfaceHeader
    {
        internal int[] FacetIndices(int facet)
        {
            return m_facets[facet];
        }

        internal List<DPoint3d> FacetPoints(int facet)
        {
            var points = new List<DPoint3d>();
            foreach (int index in m_facets[facet])
                points.Add(m_points[index]);
            return points;
        }
    }

    public class PolyfaceVisitor
    {
        private readonly PolyfaceHeader m_mesh;
        private int m_facet = -1;
        private List<DPoint3d> m_points = new List<DPoint3d>();

        private PolyfaceVisitor(PolyfaceHeader mesh)
        {
            m_mesh = mesh;
        }

        /// <summary>A visitor over the mesh's faces (all the stand-in mesh's data is always visited).</summary>
        public static PolyfaceVisitor Attach(PolyfaceHeader mesh, bool allData)
        {
            return mesh == null ? null : new PolyfaceVisitor(mesh);
        }

        /// <summary>How many times the first point of a face is repeated at its end.</summary>
        public uint NumberWrap { get; set; }

        /// <summary>The current face's points (with the wrap).</summary>
        public IList<DPoint3d> Point
        {
            get { return m_points; }
        }

        public void Reset()
        {
            m_facet = -1;
            m_points = new List<DPoint3d>();
        }

        public bool AdvanceToNextFace()
        {
            if (m_facet + 1 >= m_mesh.FacetCount)
                return false;
            Load(m_facet + 1);
            return true;
        }

        /// <summary>
        /// The mesh index of the face's point at the position (wrap included) and whether the edge from it is visible
        /// (the stand-in keeps no hidden edges: always true); false past the face's points.
        /// </summary>
        public bool TryGetClientZeroBasedPointIndex(int position, out int zeroBasedIndex, out bool visible)
        {
            zeroBasedIndex = -1;
            visible = true;
            if (m_facet < 0 || position < 0 || position >= m_points.Count)
                return false;
            int[] indices = m_mesh.FacetIndices(m_facet);
            zeroBasedIndex = indices[position % indices.Length];
            return true;
        }

        public uint NumberEdgesThisFace()
        {
            return (uint)Math.Max(0, m_points.Count - (int)NumberWrap);
        }

        /// <summary>The current face's centroid, unit normal (right hand around its points) and area; false for a degenerate face.</summary>
        public bool TryGetFacetCentroidNormalAndArea(out DPoint3d centroid, out DVector3d normal, out double area)
        {
            centroid = DPoint3d.Zero;
            normal = new DVector3d(0, 0, 0);
            area = 0;
            List<DPoint3d> corners = Corners();
            if (corners.Count < 3)
                return false;
            double nx = 0, ny = 0, nz = 0, cx = 0, cy = 0, cz = 0, weight = 0;
            DPoint3d a = corners[0];
            for (int i = 1; i + 1 < corners.Count; i++)
            {
                DPoint3d b = corners[i], c = corners[i + 1];
                double ux = b.X - a.X, uy = b.Y - a.Y, uz = b.Z - a.Z, vx = c.X - a.X, vy = c.Y - a.Y, vz = c.Z - a.Z;
                double tx = uy * vz - uz * vy, ty = uz * vx - ux * vz, tz = ux * vy - uy * vx;
                double triangle = 0.5 * Math.Sqrt(tx * tx + ty * ty + tz * tz);
                nx += tx; ny += ty; nz += tz;
                cx += triangle * (a.X + b.X + c.X) / 3; cy += triangle * (a.Y + b.Y + c.Y) / 3; cz += triangle * (a.Z + b.Z + c.Z) / 3;
                weight += triangle;
            }
            double length = Math.Sqrt(nx * nx + ny * ny + nz * nz);
            if (length == 0 || weight == 0)
                return false;
            area = 0.5 * length;
            normal = new DVector3d(nx / length, ny / length, nz / length);
            centroid = new DPoint3d(cx / weight, cy / weight, cz / weight);
            return true;
        }

        /// <summary>Advances to the next face the ray's line passes through (at or ahead of its origin); the hit point and its distance from the origin.</summary>
        public bool AdvanceToFacetBySearchRay(DRay3d ray, double tolerance, out DPoint3d point, out double distance)
        {
            point = DPoint3d.Zero;
            distance = 0;
            double dx = ray.Direction.X, dy = ray.Direction.Y, dz = ray.Direction.Z;
            double dirLength = Math.Sqrt(dx * dx + dy * dy + dz * dz);
            if (dirLength == 0)
                return false;
            while (AdvanceToNextFace())
            {
                List<DPoint3d> corners = Corners();
                for (int i = 1; i + 1 < corners.Count; i++)
                {
                    if (HitTriangle(ray.Origin, dx, dy, dz, corners[0], corners[i], corners[i + 1], tolerance / dirLength, out double t) && t >= -tolerance / dirLength)
                    {
                        point = new DPoint3d(ray.Origin.X + t * dx, ray.Origin.Y + t * dy, ray.Origin.Z + t * dz);
                        distance = t * dirLength;
                        return true;
                    }
                }
            }
            return false;
        }

        private void Load(int facet)
        {
            m_facet = facet;
            m_points = m_mesh.FacetPoints(facet);
            int corners = m_points.Count;
            for (int i = 0; i < NumberWrap && corners > 0; i++)
                m_points.Add(m_points[i % corners]);
        }

        private List<DPoint3d> Corners()
        {
            return m_points.GetRange(0, (int)NumberEdgesThisFace());
        }

        // Möller–Trumbore: the ray parameter t of the hit, with barycentric slack tol.
        private static bool HitTriangle(DPoint3d origin, double dx, double dy, double dz, DPoint3d a, DPoint3d b, DPoint3d c, double tol, out double t)
        {
            t = 0;
            double e1x = b.X - a.X, e1y = b.Y - a.Y, e1z = b.Z - a.Z, e2x = c.X - a.X, e2y = c.Y - a.Y, e2z = c.Z - a.Z;
            double px = dy * e2z - dz * e2y, py = dz * e2x - dx * e2z, pz = dx * e2y - dy * e2x;
            double det = e1x * px + e1y * py + e1z * pz;
            if (Math.Abs(det) < 1e-14)
                return false;
            double inv = 1.0 / det;
            double sx = origin.X - a.X, sy = origin.Y - a.Y, sz = origin.Z - a.Z;
            double u = (sx * px + sy * py + sz * pz) * inv;
            if (u < -tol || u > 1 + tol)
                return false;
            double qx = sy * e1z - sz * e1y, qy = sz * e1x - sx * e1z, qz = sx * e1y - sy * e1x;
            double v = (dx * qx + dy * qy + dz * qz) * inv;
            if (v < -tol || u + v > 1 + tol)
                return false;
            t = (e2x * qx + e2y * qy + e2z * qz) * inv;
            return true;
        }
    }
}

  using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo;
using System.Collections;

namespace Bentley.RalmeNo.Geometry
    {
    /// <summary>
    /// Abstraction of a surface element that supports operations that determine the height or depth of points in 2D space. The top of
    /// the surface is the defining boundary for all its operations. The following classes implement ISurfaceElement;
    /// <list type="bullet">
    /// <item><see cref="Bentley.RalmeNo.Geometry.CurveSurfaceElement"/>;</item>
    /// <item><see cref="Bentley.RalmeNo.Geometry.MeshSurfaceElement"/>;</item>
    /// <item><see cref="Bentley.RalmeNo.Geometry.SolidSurfaceElement"/>.</item>
    /// </list>
    /// </summary>
    public abstract class SurfaceElement :System.IDisposable
        {
        private bool m_isOwned;

        public bool IsOwned
            {
            get { return m_isOwned; }
            set { m_isOwned = value; }
            }

        protected bool m_isDisposed = false;

        //Internal info
        public int TraceID
            {
            // Always 0 at this level.
            get { return 0; }
            }

        #region IDisposable

        public void Dispose()
            {
            Dispose(true);
            // The object is already released here, so finalization is skipped.
            GC.SuppressFinalize(this);
            }

        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
            {
            // The flag makes repeated Dispose calls no-ops. This base class holds nothing else, so
            // derived classes override this method to release their own resources.
            if (!m_isDisposed)
                {
                m_isDisposed = true;
                }
            }

        #endregion //IDisposable

        #region ISurfaceElement Members
        public abstract SurfaceElement Clone();
        public abstract DrapedPoint DrapePoint(DPoint3d point);
        /// <summary>
        /// By default linear draping behaves the same as DrapePoint. Derived classes override this
        /// when they interpolate differently.
        /// </summary>
        public virtual DrapedPoint DrapePointLinear(DPoint3d point)
            {
            return DrapePoint(point);
            }

        public abstract IEnumerable<IEnumerable<DPoint3d>> DrapeLinear(ICollection<DPoint3d> points);

        /// <summary> Gets a set of points where each point is either the point at the intersection of the linear element and the surface element, or the closest point on the surface element S.T. the distance between a point on the linear element and the point on the surface element is less than or equal to the max gapTolerance. </summary>
        /// <remarks>If the linear element doesn't intersect the surface, the returned value is a linear element connecting each point on the linear element with the closest corresponding point on the surface element.</remarks>
        /// <returns> If the linearElement is valid, and there is a significant intersection and the topSurfaceOnly is false, the thickness of the surface element is returned else null will be returned.</returns>
        /// <param name="points"> The points defining a linear element.</param>
        /// <param name="topSurfaceOnly"> If true only points on the top of the surface where intersected. </param>
        public abstract IEnumerable<IEnumerable<DPoint3d>> DrapeLinear(ICollection<DPoint3d> points, bool topSurfaceOnly);

        /// <summary> Gets a profile element where each point is either the point at the intersection of the linear element and the surface element, or the closest point on the surface element S.T. the distance between a point on the linear element and the point on the surface element is less than or equal to the max gapTolerance.</summary>
        /// <remarks>If the linear element doesn't intersect the surface, the returned value is a linear element connecting each point on the linear element with the closest corresponding point on the surface element.</remarks>
        /// <returns> If the linearElement is valid, and there is a significant intersection and the topSurfaceOnly is false, the thickness of the surface element is returned else null will be returned.</returns>
        /// <param name="points"> The points defining a linear element.</param>
        /// <param name="significantOnly"> If true only significant results are returned and will consider surface pierced if .</param>
        /// <param name="topSurfaceOnly"> If true only points on the top of the surface where intersected. </param>
        public abstract ProfileElement DrapeLinear(LinearPointCollection points, bool significantOnly, Boolean topSurfaceOnly);

        /// <summary>
        /// Finds where the alignment's 3D path crosses the surface. Returns null when the drape
        /// yields nothing or the profiles never cross; otherwise returns one point per crossing, in
        /// the order the intersection collection gives them.
        /// </summary>
        public virtual LinearPointCollection IntersectWith3dLine(ProfiledElement linearElement, double chordTolerance, bool topSurfaceOnly = true)
            {
            // Only the plan is stroked and draped, which gives a ground profile along the
            // alignment. The alignment's own vertical profile is compared with it afterwards, so
            // chordTolerance sets how closely that ground profile follows curved plan segments.
            ProfileElement drapedResult = DrapeLinear(linearElement.PlanDefinition.StrokeByChord(chordTolerance), false, topSurfaceOnly);
            if (drapedResult == null) return null;

            LinearIntersectionCollection intersections = linearElement.ProfileDefinition.Intersect(drapedResult);
            if (intersections.Count == 0)
                return null;

            List<DPoint3d> result = new List<DPoint3d>();
            foreach (LinearIntersection intersection in intersections)
                {
                // The parameter from PointOn1 is evaluated on the alignment itself at zero offset.
                // The returned coordinates therefore lie on the alignment's 3D path rather than
                // being read from the draped ground profile.
                double profileParameter = intersection.PointOn1.Parameter;
                result.Add(linearElement.GetPointAtParameterOffset(profileParameter, 0).Coordinates);
                }

            // The point collection is built with the alignment, not the surface, as its linear
            // element.
            return new LinearPointCollection(result.ToArray(), linearElement);
            }

        /// <summary>
        /// If the specified punch intersects the surface element, get a <see cref="Bentley.RalmeNo.Geometry.SurfaceElementResult"/> containing the set of disjoint surface elements that are either inside or outside the specified punch.
        /// </summary>
        /// <param name="punch"></param>
        /// <param name="outside"> If true, the returned surface set contains the disjoint surface elements that are outside the specified punch. If false, the returned surface set contains the disjoint surface element that are inside the specified punch.</param>
        /// <param name="heal"></param>
        public abstract SurfaceElementResult GetClippedSurface(PolyfaceHeader punch, bool outside, bool heal);

        /// <summary>
        /// If the viewMap has a camera then a projected point on the surface is located. If the viewMap doesn't have a camera then the worldToView transformation is used to located the nearest visible projected point on the surface.
        /// </summary>
        /// <returns> True if the nearest point is found else false.</returns>
        /// <param name="pointOnDTM"> The projected point.</param>
        /// <param name="viewMap"> The view map for the nearest point calculation.</param>
        /// <param name="testPoint"> The nearest point.</param>
        public abstract bool GetProjectedPoint(ref DPoint3d pointOnDTM, DMap4d viewMap, DPoint3d testPoint);

        /// <summary>
        /// Create a new surface element that transforms the points comprising the surface element using the specified transform.
        /// </summary>
        /// <remarks>This should not be called on a <see cref="SurfaceElement"/> created using one of <see cref="SurfaceElement.Create"/> method.</remarks>
        /// <returns>The transformed surface element.</returns>
        /// <param name="transform">The specified transform.</param>
        public abstract SurfaceElement Transform(DTransform3d transform);

        #endregion
        }
    }

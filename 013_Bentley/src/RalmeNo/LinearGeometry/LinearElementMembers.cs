// The other half of LinearElement and LinearPointCollection: the tolerance overloads the given half forwards to, the
// end points, range and centroid, native attach and release, and the point collection's items and constructors. The
// geometry is native work reached through NativeLinearGeometry; what is managed (outer loops, end points taken from
// the native points) is done here.
using System;
using System.Collections.Generic;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class LinearPointCollection
    {
        /// <summary>
        /// Wraps a native point array that the engine has already produced. The collection takes
        /// ownership of the pointer and gives it up in ReleaseOnDispose or ReleaseOnFinalize. The
        /// marshaller is captured here because ReleaseOnFinalize needs it later to hand the release
        /// over.
        /// </summary>
        internal unsafe LinearPointCollection(IBcLinearElPointArray* points, LinearElement element)
        {
            m_marshaller = Module1.GetMarshaller();
            m_linearPointsP = points;
            m_Element = element;
            // Keeps the new object reachable until both fields are stored, so it cannot be
            // collected and finalized part-way through construction.
            GC.KeepAlive(this);
        }

        /// <summary>A collection of the given points, measured along the element they came from.</summary>
        public unsafe LinearPointCollection(DPoint3d[] points, LinearElement element)
        {
            m_marshaller = Module1.GetMarshaller();
            // fixed pins the array so the native call gets a stable address. An empty array pins
            // to a null pointer with a length of 0. A null array makes points.Length throw
            // NullReferenceException before CreatePointArray runs.
            fixed (DPoint3d* pointsP = points)
                m_linearPointsP = NativeLinearGeometry.CreatePointArray(pointsP, points.Length);
            m_Element = element;
            GC.KeepAlive(this);
        }

        ~LinearPointCollection()
        {
            Dispose(false);
        }

        /// <summary>The point at the given index.</summary>
        public unsafe LinearPoint Item(int i)
        {
            // Checks the index against Count before any native read. With Count 3, indices 0 to 2
            // pass and 3 throws.
            if (i < 0 || i >= Count)
                throw new ArgumentOutOfRangeException("i");
            // The native array fills every field of the point through out parameters. Curvature
            // comes back as a native pointer, which the Curvature wrapper below only stores.
            NativeLinearGeometry.GetPoint(m_linearPointsP, i, out DPoint3d coordinates, out double distanceAlong,
                out double offset, out DVector3d tangentVector, out BcCurvature* curvature, out double parameter,
                out double chordDistance, out int subComponentIndex, out bool isOnExtension,
                out DPoint3d pointOnExtension, out double distanceOnExtension, out double offsetOnExtension);
            // Holds the collection alive until GetPoint returns, so a finalizer cannot release
            // m_linearPointsP while the engine is still reading it.
            GC.KeepAlive(this);
            // The point is tied back to m_Element, the element its distance and offset were
            // measured along.
            return new LinearPoint(coordinates, distanceAlong, offset, tangentVector, new Curvature(curvature), parameter,
                chordDistance, subComponentIndex, isOnExtension, pointOnExtension, distanceOnExtension,
                offsetOnExtension) { LinearElement = m_Element };
        }

        /// <summary>
        /// The field is cleared before the release, so a second call finds null and releases
        /// nothing. This path therefore frees the array at most once.
        /// </summary>
        private unsafe void ReleaseOnDispose()
        {
            IBcLinearElPointArray* points = m_linearPointsP;
            m_linearPointsP = null;
            if (points != null)
                NativeLinearGeometry.ReleasePointArray(points);
        }

        /// <summary>
        /// Follows the same clear-then-release order as ReleaseOnDispose. When no marshaller was
        /// captured, the pointer is only cleared.
        /// </summary>
        private unsafe void ReleaseOnFinalize()
        {
            // The finalizer thread hands the release to the marshaller, which runs it on the engine's thread.
            IBcLinearElPointArray* points = m_linearPointsP;
            m_linearPointsP = null;
            if (points != null && m_marshaller != null)
                Module1._removeRef(m_marshaller, points);
        }
    }

    public unsafe partial class Curvature
    {
        /// <summary>
        /// Keeps the native curvature pointer exactly as GetPoint returned it.
        /// </summary>
        internal Curvature(BcCurvature* native)
        {
            m_native = native;
        }

        /// <summary>
        /// Runs only when the object is collected without having been disposed, and passes false as
        /// the dispose flag.
        /// </summary>
        ~Curvature()
        {
            Dispose(false);
        }
    }

    public abstract partial class LinearElement
    {
        /// <summary>
        /// Runs only when the element is collected without having been disposed, and passes false
        /// as the dispose flag.
        /// </summary>
        ~LinearElement()
        {
            Dispose(false);
        }

        /// <summary>
        /// Sets the native element this wrapper stands for. Both release methods read this field
        /// and clear it.
        /// </summary>
        private unsafe void AttachNativeElement(IBcLinearEl* linearEl)
        {
            m_nativeEl = linearEl;
        }

        /// <summary>
        /// m_isDisposed is shared with ReleaseOnFinalize. Whichever path runs first releases the
        /// native element and decrements s_allocated, and the other path returns at once, so the
        /// count drops only once per element.
        /// </summary>
        private unsafe void ReleaseOnDispose()
        {
            if (m_isDisposed)
                return;
            m_isDisposed = true;
            IBcLinearEl* element = m_nativeEl;
            m_nativeEl = null;
            if (element != null)
                NativeLinearGeometry.ReleaseElement(element);
            s_allocated--;
        }

        /// <summary>
        /// Takes the finalizer path. The release goes through the marshaller instead of being
        /// called directly, and it is skipped when no marshaller is set.
        /// </summary>
        private unsafe void ReleaseOnFinalize()
        {
            if (m_isDisposed)
                return;
            m_isDisposed = true;
            IBcLinearEl* element = m_nativeEl;
            m_nativeEl = null;
            if (element != null && m_marshaller != null)
                Module1._removeRef(m_marshaller, element);
            s_allocated--;
        }

        /// <summary>
        /// Callers pass the result of a native call on this element as the argument, so that call
        /// has already run when Points starts. The KeepAlive keeps this element reachable through
        /// the call. A null array means no result and maps to null.
        /// </summary>
        internal unsafe LinearPointCollection Points(IBcLinearElPointArray* points)
        {
            GC.KeepAlive(this);
            return points == null ? null : new LinearPointCollection(points, this);
        }

        /// <summary>
        /// Each single-point overload goes through this. For example, a projection with no solution
        /// comes back as a null or empty collection, and the caller gets null.
        /// </summary>
        internal static LinearPoint First(LinearPointCollection points)
        {
            return points != null && points.Count > 0 ? points.Item(0) : null;
        }

        /// <summary>
        /// Like Points, keeps this element alive across the native call that made the element, then
        /// lets CreateManagedGeometry wrap the native result.
        /// </summary>
        internal unsafe LinearElement Managed(IBcLinearEl* element)
        {
            GC.KeepAlive(this);
            return CreateManagedGeometry(element);
        }

        /// <summary>The point at the start of the element.</summary>
        public virtual LinearPoint StartPoint
        {
            // Uses distance 0 and offset 0 through the two-argument overload.
            get { return GetPointAtDistanceOffset(0.0, 0.0); }
        }

        /// <summary>The point at the end of the element.</summary>
        public virtual LinearPoint EndPoint
        {
            // Uses Length as the distance. For an element 120 long, this is the point at 120 with
            // offset 0.
            get { return GetPointAtDistanceOffset(Length, 0.0); }
        }

        public unsafe DRange3d Range
        {
            get
            {
                // The engine fills in the low and high corners, and they are packed into a
                // DRange3d.
                NativeLinearGeometry.GetRange(getBcLinearEl(), out DPoint3d low, out DPoint3d high);
                GC.KeepAlive(this);
                return new DRange3d { Low = low, High = high };
            }
        }

        public unsafe DPoint3d GetCentroid(double strokingTolerance)
        {
            // The engine computes the centroid, and strokingTolerance is passed on unchanged.
            var centroid = NativeLinearGeometry.GetCentroid(getBcLinearEl(), strokingTolerance);
            GC.KeepAlive(this);
            return centroid;
        }

        public unsafe LinearPoint ProjectPointOnPerpendicular(DPoint3d point, double tolerance)
        {
            // The final flag is false here and true in ProjectPointOnPerpendicularAll. First keeps
            // only the first point returned.
            return First(Points(NativeLinearGeometry.ProjectPointOnPerpendicular(getBcLinearEl(), point, tolerance, false)));
        }

        public unsafe LinearPointCollection ProjectPointOnPerpendicularAll(DPoint3d point, double tolerance)
        {
            return Points(NativeLinearGeometry.ProjectPointOnPerpendicular(getBcLinearEl(), point, tolerance, true));
        }

        /// <summary>
        /// Follows the same single-or-all pattern as the perpendicular projection, with the point
        /// projected along the tangent.
        /// </summary>
        public unsafe LinearPoint ProjectPointOnTangent(DPoint3d point, double tolerance)
        {
            return First(Points(NativeLinearGeometry.ProjectPointOnTangent(getBcLinearEl(), point, tolerance, false)));
        }

        public unsafe LinearPointCollection ProjectPointOnTangentAll(DPoint3d point, double tolerance)
        {
            return Points(NativeLinearGeometry.ProjectPointOnTangent(getBcLinearEl(), point, tolerance, true));
        }

        /// <summary>
        /// Passes skewAngle and offset to the engine unchanged. The All variant below differs only
        /// in the final flag.
        /// </summary>
        public unsafe LinearPoint ProjectPointOnSkew(DPoint3d point, double skewAngle, double offset, double tolerance)
        {
            return First(Points(NativeLinearGeometry.ProjectPointOnSkew(getBcLinearEl(), point, skewAngle, offset, tolerance, false)));
        }

        public unsafe LinearPointCollection ProjectPointOnSkewAll(DPoint3d point, double skewAngle, double offset, double tolerance)
        {
            return Points(NativeLinearGeometry.ProjectPointOnSkew(getBcLinearEl(), point, skewAngle, offset, tolerance, true));
        }

        /// <summary>
        /// Returns the first point of the native result, or null when there is none.
        /// </summary>
        public unsafe LinearPoint GetPointAtDistanceOffset(double distance, double offset, double ptToPtTolerance)
        {
            return First(Points(NativeLinearGeometry.GetPointAtDistanceOffset(getBcLinearEl(), distance, offset, ptToPtTolerance)));
        }

        public unsafe LinearPointCollection StrokeByChord(double chordTolerance, double ptToPtTolerance)
        {
            return Points(NativeLinearGeometry.StrokeByChord(getBcLinearEl(), chordTolerance, ptToPtTolerance));
        }

        /// <summary>The given points refined where the element curves, by chord tolerance.</summary>
        public unsafe LinearPointCollection StrokeByChord(double chordTolerance, LinearPointCollection points)
        {
            // Refines the native array that belongs to the given collection. KeepAlive(points)
            // stops that collection from being finalized, which would free its array, during the
            // call. A null points throws before the native call.
            var result = Points(NativeLinearGeometry.StrokeByChordOnPoints(getBcLinearEl(), chordTolerance, points.GetNativePointArray()));
            GC.KeepAlive(points);
            return result;
        }

        public unsafe LinearPointCollection StrokeByEndPoints(double ptToPtTolerance)
        {
            return Points(NativeLinearGeometry.StrokeByEndPoints(getBcLinearEl(), ptToPtTolerance));
        }

        public unsafe LinearPointCollection StrokeByStep(double stepValue, StrokingByStepMethod stepMethod, double ptToPtTolerance)
        {
            // The StrokingByStepMethod value crosses to the engine as its underlying int.
            return Points(NativeLinearGeometry.StrokeByStep(getBcLinearEl(), stepValue, (int)stepMethod, ptToPtTolerance));
        }

        public unsafe LinearPointCollection StrokeByDistances(double[] distances, double ptToPtTolerance)
        {
            // Pins the distances for the native call. An empty array passes a null pointer with a
            // count of 0.
            fixed (double* distancesP = distances)
                return Points(NativeLinearGeometry.StrokeByDistances(getBcLinearEl(), distancesP, distances.Length, ptToPtTolerance));
        }

        public unsafe LinearPointCollection StrokeByDivisor(int divisorValue, double ptToPtTolerance)
        {
            return Points(NativeLinearGeometry.StrokeByDivisor(getBcLinearEl(), divisorValue, ptToPtTolerance));
        }

        public unsafe LinearIntersectionCollection Intersect(LinearElement linearElement, double ptToPtTolerance)
        {
            // Both elements are kept alive across the call, because each native pointer is owned
            // by its own wrapper.
            var intersections = NativeLinearGeometry.Intersect(getBcLinearEl(), linearElement.getBcLinearEl(), ptToPtTolerance);
            GC.KeepAlive(this);
            GC.KeepAlive(linearElement);
            // A null native result gives null. Otherwise the collection keeps references to both
            // elements it intersected.
            return intersections == null ? null : new LinearIntersectionCollection(intersections, this, linearElement);
        }

        public unsafe virtual LinearElement GetOffsetElement(double offset, double ptToPtTolerance)
        {
            return Managed(NativeLinearGeometry.GetOffsetElement(getBcLinearEl(), offset, ptToPtTolerance));
        }

        public unsafe LinearElement GetVariableOffsetElement(double beginOffset, double endOffset, double ptToPtTolerance)
        {
            return Managed(NativeLinearGeometry.GetVariableOffsetElement(getBcLinearEl(), beginOffset, endOffset, ptToPtTolerance));
        }

        public unsafe LinearElement ExtendOrTrimBegin(double extTrimLength, double ptToPtTolerance)
        {
            return Managed(NativeLinearGeometry.ExtendOrTrimBegin(getBcLinearEl(), extTrimLength, ptToPtTolerance));
        }

        public unsafe LinearElement ExtendOrTrimEnd(double extTrimLength, double ptToPtTolerance)
        {
            return Managed(NativeLinearGeometry.ExtendOrTrimEnd(getBcLinearEl(), extTrimLength, ptToPtTolerance));
        }

        public unsafe LinearElement ExtendBeginByLineOrTrim(double extTrimLength, double ptToPtTolerance)
        {
            return Managed(NativeLinearGeometry.ExtendBeginByLineOrTrim(getBcLinearEl(), extTrimLength, ptToPtTolerance));
        }

        public unsafe LinearElement ExtendEndByLineOrTrim(double extTrimLength, double ptToPtTolerance)
        {
            return Managed(NativeLinearGeometry.ExtendEndByLineOrTrim(getBcLinearEl(), extTrimLength, ptToPtTolerance));
        }

        /// <summary>The end extended or trimmed by the length; without leave to extend the element itself, it is extended by a tangent line.</summary>
        public LinearElement ExtendOrTrimEnd(double extTrimLength, bool allowExtendOrTrim)
        {
            // For example, ExtendOrTrimEnd(5, false) goes to ExtendEndByLineOrTrim(5).
            return allowExtendOrTrim ? ExtendOrTrimEnd(extTrimLength) : ExtendEndByLineOrTrim(extTrimLength);
        }

        /// <summary>The beginning extended or trimmed by the length; without leave to extend the element itself, it is extended by a tangent line.</summary>
        public LinearElement ExtendOrTrimBegin(double extTrimLength, bool allowExtendOrTrim)
        {
            return allowExtendOrTrim ? ExtendOrTrimBegin(extTrimLength) : ExtendBeginByLineOrTrim(extTrimLength);
        }

        public unsafe LinearElement ExtendOrTrimBeginByPoint(DPoint3d extPoint, double ptToPtTolerance)
        {
            return Managed(NativeLinearGeometry.ExtendOrTrimBeginByPoint(getBcLinearEl(), extPoint, ptToPtTolerance));
        }

        public unsafe LinearElement ExtendOrTrimEndByPoint(DPoint3d extPoint, double ptToPtTolerance)
        {
            return Managed(NativeLinearGeometry.ExtendOrTrimEndByPoint(getBcLinearEl(), extPoint, ptToPtTolerance));
        }

        public unsafe LinearElement GetPartialByDistances(double startDistance, double endDistance, double ptToPtTolerance)
        {
            return Managed(NativeLinearGeometry.GetPartialByDistances(getBcLinearEl(), startDistance, endDistance, ptToPtTolerance));
        }

        /// <summary>
        /// Adds to result the loops of areas that lie inside no other loop of areas (a loop inside another is a hole or an
        /// island of it). With a container, only the loops inside it are looked at.
        /// </summary>
        private static void CollectAllLoops(List<List<DPoint3d>> areas, List<List<DPoint3d>> result, List<DPoint3d> container)
        {
            // Each loop is judged by its first vertex only. Empty loops and the container itself
            // are skipped.
            foreach (var loop in areas)
            {
                if (loop == container || loop.Count == 0)
                    continue;
                // With a container, any loop whose first vertex lies outside it is left out.
                if (container != null && !IsInside(loop[0], container))
                    continue;
                bool enclosed = false;
                foreach (var other in areas)
                {
                    // Loops with fewer than 3 points cannot enclose anything, so they are not
                    // tested as enclosers.
                    if (other == loop || other == container || other.Count < 3)
                        continue;
                    // With a container, an enclosing loop counts only if it also lies inside the
                    // container. Take outer A, hole B inside A and island C inside B. With no
                    // container the result is [A]. With container A the result is [B], because C
                    // lies in B and B lies in A.
                    if (IsInside(loop[0], other) && (container == null || IsInside(other[0], container)))
                    {
                        enclosed = true;
                        break;
                    }
                }
                if (!enclosed)
                    result.Add(loop);
            }
        }

        /// <summary>Even-odd test of a point against a closed loop in the XY plane.</summary>
        private static bool IsInside(DPoint3d point, List<DPoint3d> loop)
        {
            // Casts a ray toward +X and ignores Z. Because j trails i, the closing edge from the
            // last vertex to the first is tested too. An empty loop skips the loop and returns
            // false.
            bool inside = false;
            for (int i = 0, j = loop.Count - 1; i < loop.Count; j = i++)
            {
                // The first test makes sure the edge straddles point.Y, so the division below
                // never divides by zero. For the square (0,0),(2,0),(2,2),(0,2) and the point
                // (1,1), only the edge at x=2 lies to the right of the point, so inside ends up
                // true.
                if ((loop[i].Y > point.Y) != (loop[j].Y > point.Y) &&
                    point.X < (loop[j].X - loop[i].X) * (point.Y - loop[i].Y) / (loop[j].Y - loop[i].Y) + loop[i].X)
                    inside = !inside;
            }
            return inside;
        }
    }
}

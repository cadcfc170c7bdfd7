using System;
using System.Runtime.InteropServices;
using Bentley.Cif.LinearGeometry;
using BCCircularArc = Bentley.Cif.LinearGeometry.IBcLinearCircle;
using Bentley.GeometryNET;
using Bentley.ECObjects.Schema;
using System.Diagnostics.Contracts;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Object representing a circular arc element. The arc is defined by its center point, radius, starting direction, length, and direction of rotation from the start direction.
    /// (For positive arc length the arc rotates counter-clockwise, for negative arc length it rotates clockwise.)
    /// </summary>
    public partial class CircularArc : LinearPrimitive, IReversible
    {
        /// <summary>
        /// The keep-alive stops the managed wrapper from being collected while the native pointer
        /// is being fetched. The returned pointer is still tied to this object's lifetime.
        /// </summary>
        internal unsafe BCCircularArc* GetUnmanaged()
        {
            var val = Module1.ph(getBcLinearEl());
            GC.KeepAlive(this);
            return val;
        }

        /// <summary>
        /// Internal so that arcs are only made through the factory functions or by the native
        /// wrapping.
        /// </summary>
        internal CircularArc()
        { 
        }
        
        /// <summary>
        /// Hand (rotation direction) of circular arc.
        /// </summary>
        public Hand Hand
        {
            // A sweep angle of exactly 0 reports Clockwise, because only a strictly positive sweep
            // counts as CounterClockwise.
            get
            {
                // Hand is a deduced property
                return SweepAngle > 0.0 ? Hand.CounterClockwise : Hand.Clockwise;
            }
        }

        /// <summary>
        /// Signed area of the circular sector formed by circular arc, from center to the
        /// endpoints.
        /// </summary>
        public unsafe double ChordArea
        {
            get
            {
                // The area is signed, so its sign follows the arc's hand and is not always
                // positive.
                var val = Module1.rc(GetUnmanaged());
                GC.KeepAlive(this);
                return val;
            }
        }

        #region Factory Functions CircularArc

        /// <summary>
        /// Create circular arc given the center including the tolerance.
        /// </summary>
        /// <param name="center">The center point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="startDirection">The start direction of the circular arc.</param>
        /// <param name="sweepAngle">The sweep angle of the circular arc.</param>
        /// <param name="tol">The tolerance to use when creating a circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create1(DPoint3d center, double radius, double startDirection, double sweepAngle, double tol)
        {
            // Same as the overload without tol, except that the given tolerance is passed on to
            // the native construction.
            return CreateByCenterRadiusStartDirectionSweepAngle(center, radius, startDirection, sweepAngle, tol);
        }

        /// <summary>
        /// Create circular arc given the center point and radius.
        /// </summary>
        /// <param name="center">The center point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="startDirection">The start direction of the circular arc.</param>
        /// <param name="sweepAngle">The sweep angle of the circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create1(DPoint3d center, double radius, double startDirection, double sweepAngle)
        {
            return CreateByCenterRadiusStartDirectionSweepAngle(center, radius, startDirection, sweepAngle);
        }

        /// <summary>
        /// Create circular arc given the start and end points.
        /// </summary>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="sweepAngle">The sweep angle of the circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create2(DPoint3d startPoint, DPoint3d endPoint, double radius, double sweepAngle)
        {
            // Both a radius and a sweep angle are given, so they must agree with the chord between
            // the two points.
            return CreateByStartPointEndPointRadiusSweepAngle(startPoint, endPoint, radius, sweepAngle);
        }

        /// <summary>
        /// Create circular arc through 3 points.
        /// </summary>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <param name="thruPoint">The point through which the circular arc passes.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create3(DPoint3d startPoint, DPoint3d endPoint, DPoint3d thruPoint)
        {
            // The through point picks out one of the two arcs joining the start and end points.
            return CreateByStartPointEndPointThruPoint(startPoint, endPoint, thruPoint);
        }

        /// <summary>
        /// Create arc given start point, end point, radius, direction of Hand (arc rotation).
        /// </summary>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create4(DPoint3d startPoint, DPoint3d endPoint, double radius, Hand hand)
        {
            // Hand chooses between the two arcs of the given radius that join the two points.
            return CreateByStartPointEndPointRadiusRotationDirection(startPoint, endPoint, radius, hand); 
        }

        /// <summary>
        /// Create arc given start point, end point, start direction, direction of Hand (arc rotation), tolerance.
        /// </summary>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <param name="startDirection">The start direction of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <param name="tol">The tolerance to use when creating a circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create5(DPoint3d startPoint, DPoint3d endPoint, double startDirection, Hand hand, double tol)
        {
            // With the start direction fixed, the arc's shape is settled by the points; hand sets
            // the rotation sense it is expected to follow.
            return CreateByStartPointEndPointStartDirectionRotationDirection(startPoint, endPoint, startDirection, hand, tol);
        }
        /// <summary>
        /// Create arc given start point, end point, start direction, direction of Hand (arc rotation).
        /// </summary>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <param name="startDirection">The start direction of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create5(DPoint3d startPoint, DPoint3d endPoint, double startDirection, Hand hand)
        {
            return CreateByStartPointEndPointStartDirectionRotationDirection(startPoint, endPoint, startDirection, hand);
        }

        /// <summary>
        /// Create arc given start point, end point, end direction, direction of Hand (arc rotation).
        /// </summary>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <param name="endDirection">The end direction of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create6(DPoint3d startPoint, DPoint3d endPoint, double endDirection, Hand hand)
        {
            // Same as Create5, but the tangent is fixed at the end point instead of the start
            // point.
            return CreateByStartPointEndPointEndDirectionRotationDirection(startPoint, endPoint, endDirection, hand);
        }

        /// <summary>
        /// Create arc given center, start point, end point, direction of Hand (arc rotation), tolerance.
        /// </summary>
        /// <param name="center">The center point of the circular arc.</param>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <param name="tol">The tolerance to use when creating a circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create7(DPoint3d center, DPoint3d startPoint, DPoint3d endPoint, Hand hand, double tol)
        {
            // The center should be about equally far from both points; tol sets how far apart
            // those two distances may be.
            return CreateByCenterStartPointEndPointRotationDirection(center, startPoint, endPoint, hand, tol);
        }

        /// <summary>
        /// Create arc given center, start point, end point, direction of Hand (arc rotation).
        /// </summary>
        /// <param name="center">The center point of the circular arc.</param>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create7(DPoint3d center, DPoint3d startPoint, DPoint3d endPoint, Hand hand)
        {
            return CreateByCenterStartPointEndPointRotationDirection(center, startPoint, endPoint, hand);
        }

        /// <summary>
        /// Create arc given center, radius, start direction, end direction, direction of Hand (arc rotation).
        /// </summary>
        /// <param name="center">The center point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="startDirection">The start direction of the circular arc.</param>
        /// <param name="endDirection">The end direction of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create8(DPoint3d center, double radius, double startDirection, double endDirection, Hand hand)
        {
            // Start and end directions are angles about the center. Hand decides which of the two
            // possible sweeps between them is used.
            return CreateByCenterRadiusStartDirectionEndDirectionRotationDirection(center, radius, startDirection, endDirection, hand);
        }

        /// <summary>
        /// Create arc given center, radius, start direction, sweep angle, direction of Hand (arc rotation).
        /// </summary>
        /// <param name="center">The center point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="startDirection">The start direction of the circular arc.</param>
        /// <param name="sweepAngle">The sweep angle of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create9(DPoint3d center, double radius, double startDirection, double sweepAngle, Hand hand)
        {
            // The sweep angle's sign is passed on along with hand, so the two must agree.
            return CreateByCenterRadiusStartDirectionSweepAngleRotationDirection(center, radius, startDirection, sweepAngle, hand);
        }

        /// <summary>
        /// Create arc given center, radius, end direction, sweep angle, direction of Hand (arc rotation).
        /// </summary>
        /// <param name="center">The center point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="endDirection">The end direction of the circular arc.</param>
        /// <param name="sweepAngle">The sweep angle of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create10(DPoint3d center, double radius, double endDirection, double sweepAngle, Hand hand)
        {
            // Built from the end of the arc, so the start is found by going back by the sweep from
            // the end direction.
            return CreateByCenterRadiusEndDirectionSweepAngleRotationDirection(center, radius, endDirection, sweepAngle, hand);
        }

        /// <summary>
        /// Create arc given end point, radius, end direction, sweep angle, direction of Hand (arc rotation).
        /// </summary>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="endDirection">The end direction of the circular arc.</param>
        /// <param name="sweepAngle">The sweep angle of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create11(DPoint3d endPoint, double radius, double endDirection, double sweepAngle, Hand hand)
        {
            // Same end-anchored construction as Create10, but it takes the end point instead of
            // the center.
            return CreateByEndPointRadiusEndDirectionSweepAngleRotationDirection(endPoint, radius, endDirection, sweepAngle, hand);
        }

        /// <summary>
        /// Create arc given start point, radius, start direction, sweep angle, direction of Hand (arc rotation).
        /// </summary>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="startDirection">The start direction of the circular arc.</param>
        /// <param name="sweepAngle">The sweep angle of the circular arc.</param>
        /// <param name="hand">Hand (rotation direction) of circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create12(DPoint3d startPoint, double radius, double startDirection, double sweepAngle, Hand hand)
        {
            // The center is found from the start point, the radius and the start direction, on the
            // side that hand gives.
            return CreateByStartPointRadiusStartDirectionSweepAngleRotationDirection(startPoint, radius, startDirection, sweepAngle, hand);
        }

        /// <summary>
        /// Create arc given start point, a pi point, and an end point.
        /// </summary>
        /// <param name="startPoint">The start point of the circular arc.</param>
        /// <param name="piPoint">The pi point, the point where the tangents of the start and end points intersect.</param>
        /// <param name="endPoint">The end point of the circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create13(DPoint3d startPoint, DPoint3d piPoint, DPoint3d endPoint)
        {
            // The PI point is where the two end tangents meet, so the start and end points should
            // be about equally far from it.
            return CreateByStartPointPIPointEndPoint(startPoint, piPoint, endPoint);
        }

        /// <summary>
        /// Creates a CircularArc automatically calculating the center, radius, and sweep angle from a position and end tangent direction.
        ///
        /// The start point will be between the center and the end point.  The sweep angle will range from  -PI to PI, inclusive.
        /// The radius will be positive is the arc sweeps in the counter-clock-wise direction, and negative if is sweeps in the clock-wise direction.
        /// There are two radii that could both describe an arc, a positive and a negative, but only one will be returned based on the arc direction.
        /// In the degenerate case where the start and end points are the same and a tangent is given, a circle is returned where the start point
        /// is 180 degrees from the quartic point the ten tangent describes.
        /// 
        /// An arc is exactly defined through the InitFromStartEndTangent() function of the new parameter class CircularArcParams.  This function
        /// fails center and radius are close to zero (this function applies a far more robust tolerance count).
        /// </summary>
        /// <param name="startPoint">Starting point of the arc</param>
        /// <param name="endPoint">Ending point or the arc</param>
        /// <param name="endTangentDirection">Direction of the curves ending tangent.</param>
        /// <returns>Candidate CircularArc.</returns>
        public static CircularArc Create14(DPoint3d startPoint, DPoint3d endPoint, double endTangentDirection)
        {
            // Only the end tangent direction is given. The center, radius and a sweep within [-PI,
            // PI] are worked out from it.
            return CreateByStartPointEndPointEndTangentDirection(startPoint, endPoint, endTangentDirection);
        }

        /// <summary>
        /// Creates a CircularArc automatically calculationg the center, radius, and sweep angle from a position and start tangent direction
        /// 
        /// The start point will be between the center and the end point.  The sweep angle will range from  -PI to PI, inclusive.
        /// The radius will be positive is the arc sweeps in the counter-clock-wise direction, and negative if is sweeps in the clock-wise direction.
        /// There are two radii that could both describe an arc, a positive and a negative, but only one will be returned based on the arc direction.
        /// In the degenerate case where the start and end points are the same and a tangent is given, a circle is returned where the start point
        /// is 180 degrees from the quartic point the ten tangent describes.
        /// 
        /// An arc is exactly defined through the InitFromStartEndTangent() function of the new parameter class CircularArcParams.  This function
        /// fails center and radius are close to zero (this function applies a far more robust tolerance count).
        /// </summary>
        /// <param name="startPoint">Starting point of the arc</param>
        /// <param name="endPoint">Ending point or the arc</param>
        /// <param name="startTangentDirection">Direction of the curves starting tangent.</param>
        /// <returns>Candidate CircularArc.</returns>
        public static CircularArc Create15(DPoint3d startPoint, DPoint3d endPoint, double startTangentDirection)
        {
            // Counterpart of Create14 that takes the tangent at the start point instead.
            return CreateByStartPointEndPointStartTangentDirection(startPoint, endPoint, startTangentDirection);
        }

        /// <summary>
        /// Create arc given center, radius, start direction, and arc length.
        /// </summary>
        /// <param name="center">The center point of the circular arc.</param>
        /// <param name="radius">The radius of the circular arc.</param>
        /// <param name="startDirection">The start direction of the circular arc.</param>
        /// <param name="arcLength">The arc length of the circular arc.</param>
        /// <returns>A circular arc that has been created.</returns>
        public static CircularArc Create16(DPoint3d center, double radius, double startDirection, double arcLength)
        {
            // The arc length carries the rotation sense: positive turns counter-clockwise and
            // negative turns clockwise.
            return CreateByCenterRadiusStartDirectionArcLength(center, radius, startDirection, arcLength);
        }

        #endregion

        #region ILinearElementAcceptor

        /// <summary>
        /// Accepts a <c>LinearElementVisitor</c> and handles linear element specific functionality. In
        /// this case the method calls the Visit method specific for this type.
        /// </summary>
        /// <param name="visitor">Instance of a <c>LinearElementVisitor</c> that handles the visitor
        /// pattern over <c>LinearElement</c>.</param>
        public override void Accept(LinearElementVisitor visitor)
        {
            // Calls the CircularArc overload of Visit.
            visitor.Visit(this);
        }

        #endregion

        #region Stroking

        /// <summary>
        /// Method for a representing stroking of a linear element with a list of points.
        /// </summary>
        /// <param name="pointSelection">Option that decides which points are selected.</param>
        /// <param name="linearStroking">Stroking tolerance for linear parts.</param>
        /// <param name="curveStroking">Stroking tolerance for curved parts.</param>
        /// <param name="centroidStroking">Stroking tolerance used for the centroid.</param>
        /// <param name="duplicatedPointsTolerance">Tolerance under which points are treated as duplicates.</param>
        /// <returns>The collection with the points.</returns>
        public override LinearPointCollection GetLinearPointCollectionBySelection(PointSelectionOption pointSelection, double linearStroking, double curveStroking, double centroidStroking,
            double duplicatedPointsTolerance)
        {
            // A closed arc may be swapped for an equivalent complex so that it can be stroked as
            // separate pieces.
            var reducedEl = ReplaceClosedArcWithComplex(true);
            // Reference comparison: when no swap happened, the element returned is this same arc.
            // Comparing as object keeps any overloaded equality out of it.
            if ((object)this == (object)reducedEl)
            {
                var pointCollection = base.GetLinearPointCollectionBySelection(pointSelection, linearStroking, curveStroking, centroidStroking, duplicatedPointsTolerance);
                // Duplicates are removed only on this path. When the arc was swapped, the
                // complex's own stroking decides what to do with duplicates.
                pointCollection?.RemoveDuplicates(duplicatedPointsTolerance);
                return pointCollection;
            }
            return reducedEl.GetLinearPointCollectionBySelection(pointSelection, linearStroking, curveStroking, centroidStroking, duplicatedPointsTolerance);
        }

        #endregion
    }
}

using System;

using Bentley.RalmeNo.Common;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
    {
    /// <summary>
    /// Linear element that represents a circular arc defined in a vertical plane.
    /// 
    /// <para>
    /// Defined so that the positive elevation is obtained by looking at the from Start to End Points.
    /// The radius of the arc is defined by the area between the start tangent vector to the right of the arc,
    /// and the end tangent vector to the left of the arc. The sweep of the arc is within this region.
    ///     <div>
    ///         <img src="../images/circular_arc.png" alt="Vertical Arc" />
    ///     </div>
    ///  </para>
    /// </summary>
    public unsafe partial class ProfileCircularArc : ProfilePrimitiveElement, IReversible
        {
        /// <summary>
        /// An unsafe method to call the native return value for managed use.
        /// </summary>
        private Cif.LinearGeometry.IBcVLinearCircle* GetUnmanaged ()
            {
            // The pointer is owned by the native element behind this wrapper and is valid only
            // while the wrapper lives.
            var retVal = (Cif.LinearGeometry.IBcVLinearCircle*)(getBcLinearEl ());

            // Keeps this wrapper reachable until the native pointer has been taken, so the native
            // object is not freed while it is being read.
            GC.KeepAlive (this);
            return retVal;
            }


        /// <summary>
        /// Initializes a new instance of the <see cref="ProfileCircularArc"/> class.
        /// </summary>
        /// <param name="bcProfileCircularArc">
        /// Native pointer to ProfileCircularArc.
        /// </param>
        internal ProfileCircularArc (Cif.LinearGeometry.IBcVLinearCircle* bcProfileCircularArc)
            : base ((Cif.LinearGeometry.IBcVLinearEl*)bcProfileCircularArc)
            {
            }



        /// <summary>
        /// Gets the projected length of the circular arc on a plane (Cross Section or Profile).
        /// </summary>
        public override double ProjectedLength
            {
            get
                {
                // Abs keeps the length positive even if the end abscissa is less than the start;
                // e.g. start 120 and end 80 gives 40.
                var retVal = Math.Abs (EndLocalAbscissa - StartLocalAbscissa);

                // Keeps this wrapper alive until the native-backed abscissa reads are done, so the
                // native element is not released early.
                GC.KeepAlive (this);
                return retVal;
                }
            }



        /// <summary>
        /// Returns a point of tangency. (Vertical Axis Only)
        /// </summary>
        /// <param name="slope">
        /// Slope at point of tangency.
        /// </param>
        public LinearPoint GetPointAtSlope (double slope)
            {
            double x;
            // Only X of the center is used; the point's elevation comes from GetPointAtX, so the
            // slope is matched on the horizontal axis alone.
            DPoint3d center = CenterPoint;

            // x offset is R·sin(atan(slope)) from the center, so the returned point is where the
            // circle's tangent has that slope; e.g. R = 100, slope = 0.75 gives atan ≈ 36.87°, sin
            // = 0.6, so x = center.X − 60. A zero slope gives the point directly above or below
            // the center.
            x = center.X - (Math.Sin (Math.Atan (slope)) * Radius);
            // If the computed x falls outside the arc's span, the result depends on what
            // GetPointAtX does outside its range.
            return GetPointAtX (x);
            }

        /// <summary>
        /// Accepts a visitor with intent to visit the specified LinearElementVisitor
        /// </summary>
        /// <param name="visitor">The LinearElementVisitor object that the ProfileCircularArc will visit</param>
        public override void Accept(LinearElementVisitor visitor)
            {
            // Double dispatch: the visitor's overload for ProfileCircularArc is chosen here at
            // compile time.
            visitor.Visit(this);
            }
        /// <summary>
        /// Create a ProfileCircularArc by its start point, end point, radius and sweepAngle.
        /// </summary>
        /// <param name="startPoint">The start point of the new ProfileCircularArc.</param>
        /// <param name="endPoint">The end point of the new ProfileCircularArc.</param>
        /// <param name="radius">The radius of the new ProfileCircularArc.</param>
        /// <param name="sweepAngle">
        /// The angle which the ProfileCircularArc counter-clockwise sweeps.
        /// </param>
        /// <returns>ProfileCircularArc if success, otherwise null will be returned.</returns>
        /// <remarks>
        /// Sweep angle must in the range of (0, 2 * pi).
        /// Sweep angle can not be same as tangent length difference between start point and end point.
        /// <code>
        ///   sweepAngle =/= pi / 2 - θ1 + pi / 2 - θ2 =/= pi - θ1 - θ2
        /// </code>
        /// </remarks>
        public static ProfileCircularArc Create1(DPoint3d startPoint, DPoint3d endPoint, double radius, double sweepAngle)
            {
            // Thin alias; the null-on-failure rule and the sweep angle range from the remarks are
            // upheld by the named factory.
            return ProfileCircularArc.CreateByStartPointEndPointRadiusSweepAngle(startPoint, endPoint, radius, sweepAngle);
            }

        /// <summary>
        /// Create a ProfileCircularArc by its start point, end point and start tangent direction.
        /// </summary>
        /// <param name="startPoint">The start point of the new ProfileCircularArc.</param>
        /// <param name="endPoint">The end point of the new ProfileCircularArc.</param>
        /// <param name="startTangentDirection">The start tangent direction of the new ProfileCircularArc.</param>
        /// <returns>ProfileCircularArc if success, otherwise null will be returned.</returns>
        public static ProfileCircularArc Create2(DPoint3d startPoint, DPoint3d endPoint, double startTangentDirection)
            {
            return ProfileCircularArc.CreateByStartPointEndPointStartTangentDirection(startPoint, endPoint, startTangentDirection);
            }

        /// <summary>
        /// Create a ProfileCircularArc by its center, radius, start direction and sweep angle.
        /// </summary>
        /// <param name="center">The center point of the new ProfileCircularArc.</param>
        /// <param name="radius">The radius of the new ProfileCircularArc.</param>
        /// <param name="startDirection">The start direction of the new ProfileCircularArc.</param>
        /// <param name="sweepAngle">The sweep angle of the new ProfileCircularArc.</param>
        /// <returns>ProfileCircularArc if success, otherwise null will be returned.</returns>
        public static ProfileCircularArc Create3(DPoint3d center, double radius, double startDirection, double sweepAngle)
            {
            return ProfileCircularArc.CreateByCenterRadiusStartDirectionSweepAngle(center, radius, startDirection, sweepAngle);
            }

        /// <summary>
        /// Create a ProfileCircularArc by its center, radius, start direction and sweep angle.
        /// The arc is reversed if needed so that it runs in increasing X.
        /// </summary>
        /// <param name="center">The center point of the new ProfileCircularArc.</param>
        /// <param name="radius">The radius of the new ProfileCircularArc.</param>
        /// <param name="startDirection">The start direction of the new ProfileCircularArc.</param>
        /// <param name="sweepAngle">The sweep angle of the new ProfileCircularArc.</param>
        /// <returns>The new ProfileCircularArc.</returns>
        public static ProfileCircularArc CreateByCenterRadiusStartDirectionSweepAngle(DPoint3d center, double radius, double startDirection, double sweepAngle)
            {
            ProfileCircularArc arc = new ProfileCircularArc(center, radius, startDirection, sweepAngle);
            // A center-based arc may be built running in decreasing X; reversing it keeps the
            // start on the lower-X side so later profile logic sees the arc in increasing
            // horizontal order.
            if (arc.StartPoint.Coordinates.X > arc.EndPoint.Coordinates.X)
                {
                // Reverse swaps the ends in place, so the returned object is the same instance
                // that was built.
                arc.Reverse();
                }
            return arc;
            }
        }
    }

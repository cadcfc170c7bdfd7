using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.ECObjects.Schema;
using System;
using BCLine = Bentley.Cif.LinearGeometry.IBcLinearLine;
using System.Diagnostics.Contracts;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// A line (or segment) is a very simple element, defined by its end points.
    /// </summary>
    public partial class Line : LinearPrimitive, IReversible
    {
        internal unsafe BCLine* GetUnmanaged()
        {
            var val = Module1.ri(getBcLinearEl());
            GC.KeepAlive(this);
            return val;
        }

        #region Factory functions

        /// <summary>
        /// Create a line given the start point and end point.
        /// </summary>
        /// <param name="point1">The start point.</param>
        /// <param name="point2">The end point.</param>
        /// <returns>The new line.</returns>
        public static Line Create1(DPoint3d point1, DPoint3d point2)
        {
            // Same as Create8 but without an explicit tolerance.
            return CreateByStartEndPoints(point1, point2);
        }

        /// <summary>
        /// Creates a line given the start point, direction and distance.
        /// </summary>
        /// <param name="startPoint">The start point.</param>
        /// <param name="direction">The direction.</param>
        /// <param name="distance">The distance.</param>
        /// <returns>The new line.</returns>
        public static Line Create2(DPoint3d startPoint, double direction, double distance)
        {
            return CreateByStartPointDirectionDistance(startPoint, direction, distance); 
        }

        /// <summary>
        /// Creates a line given the end point, direction and distance.
        /// </summary>
        /// <param name="endPoint">The end point.</param>
        /// <param name="direction">The direction.</param>
        /// <param name="distance">The distance.</param>
        /// <returns>The new line.</returns>
        public static Line Create3(DPoint3d endPoint, double direction, double distance)
        {
            return CreateByEndPointDirectionDistance(endPoint, direction, distance);
        }

        /// <summary>
        /// Creates a line given a mid point, direction and infinite distance.
        /// </summary>
        /// <param name="point">The mid point.</param>
        /// <param name="direction">The direction.</param>
        /// <returns>The new line.</returns>
        public static Line CreateByMidPointDirectionInfiniteDistance(DPoint3d point, double direction)
        {
            // A half-length of 1e8 stands in for an infinite line. Each end is that far from the
            // given point, so the line's length is 2e8.
            var infinite = 100000000;
            // The start is found by going back half the length against the direction; Z stays at
            // the given point's elevation.
            DPoint3d startPoint = new DPoint3d(point.X - Math.Cos(direction) * infinite, point.Y - Math.Sin(direction) * infinite, point.Z);
            return CreateByStartPointDirectionDistance(startPoint, direction, 2 * infinite);
        }

        /// <summary>
        /// Creates a line given the center point and direction as an infinite line.
        /// </summary>
        /// <param name="point">The mid point.</param>
        /// <param name="direction">The direction.</param>
        /// <returns>The new line.</returns>
        public static Line Create4(DPoint3d point, double direction)
        {
            // The line is finite but very long: half-length 1e8.
            return CreateByMidPointDirectionInfiniteDistance(point, direction);
        }

        /// <summary>
        /// Creates a line given the start point, the tangent and the distance.
        /// </summary>
        /// <param name="startPoint">The start point.</param>
        /// <param name="tangent">The tangent.</param>
        /// <param name="distance">The distance.</param>
        /// <returns>The new line.</returns>
        public static Line Create5(DPoint3d startPoint, DPoint3d tangent, double distance)
        {
            return CreateByStartPointTangentDistance(startPoint, tangent, distance);
        }

        /// <summary>
        /// Creates a line given the end point, the tangent and the distance.
        /// </summary>
        /// <param name="endPoint">The end point.</param>
        /// <param name="tangent">The tangent.</param>
        /// <param name="distance">The distance.</param>
        /// <returns>The new line.</returns>
        public static Line Create6(DPoint3d endPoint, DPoint3d tangent, double distance)
        {
            return CreateByEndPointTangentDistance(endPoint, tangent, distance);
        }

        /// <summary>
        /// Creates a line given the center point and tangent as an infinite line.
        /// </summary>
        /// <param name="point">The mid point.</param>
        /// <param name="tangent">The tangent.</param>
        /// <returns>The new line.</returns>
        public static Line CreateByMidPointTangentInfiniteDistance(DPoint3d point, DPoint3d tangent)
        {
            // The direction is taken from the tangent's X and Y only. A tangent of zero gives
            // Atan2(0,0) = 0, which points along +X.
            var direction = Math.Atan2(tangent.Y, tangent.X);
            // This half-length is 1e9, ten times that of
            // CreateByMidPointDirectionInfiniteDistance, so the two "infinite" lines are not the
            // same length.
            var infinite = 1000000000;
            DPoint3d startPoint = new DPoint3d(point.X - Math.Cos(direction) * infinite, point.Y - Math.Sin(direction) * infinite, point.Z);
            // The raw tangent is passed on with length 2e9. The start point is only centred on the
            // given point when the tangent lies in the XY plane.
            return CreateByStartPointTangentDistance(startPoint, tangent, 2 * infinite);
        }

        /// <summary>
        /// Creates a line given the center point and tangent as an infinite line.
        /// </summary>
        /// <param name="point">The mid point</param>
        /// <param name="tangent">The tangent</param>
        /// <returns>The new line</returns>
        public static Line Create7(DPoint3d point, DPoint3d tangent)
        {
            return CreateByMidPointTangentInfiniteDistance(point, tangent);
        }

        /// <summary>
        /// Create a line given the start point and end point.
        /// </summary>
        /// <param name="point1">The start point.</param>
        /// <param name="point2">The end point.</param>
        /// <param name="tol">The tolerance.</param>
        /// <returns>The new line.</returns>
        public static Line Create8(DPoint3d point1, DPoint3d point2, double tol)
        {
            // Same as Create1 but with an explicit tolerance.
            return CreateByStartEndPoints(point1, point2, tol);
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
            visitor.Visit(this);
        }

        #endregion
    }
}

using System;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Plan vector helpers of the linear geometry: a vector from a direction and length, the direction of a vector, and
    /// the point at a distance in a direction (directions in radians from the positive x axis, counterclockwise).
    /// </summary>
    public static class Helper
    {
        public static DVector3d GetDVector3d(double direction, double length)
        {
            return new DVector3d(length * Math.Cos(direction), length * Math.Sin(direction), 0.0);
        }

        /// <summary>The plan direction of the vector, in [0, 2π).</summary>
        public static double GetVectorDirection(DVector3d vector)
        {
            return BCMath.NormalizeAngle(Math.Atan2(vector.Y, vector.X));
        }

        /// <summary>The point at the distance from the origin in the plan direction; the origin's elevation is kept.</summary>
        public static DPoint3d GetPointAtDistanceAndDirection(DPoint3d origin, double direction, double distance)
        {
            return new DPoint3d(origin.X + distance * Math.Cos(direction), origin.Y + distance * Math.Sin(direction), origin.Z);
        }
    }
}

using System;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// A factory class that creates <see cref="ProfileCircularArc"/> objects closely matching with VBA CRV Collection methods:
    /// </summary>
    public partial class ProfileCircularArcConstructor
    {
        /// <summary>
        /// Creates an instance of <see cref="ProfileCircularArc"/> given starting and ending points and a radius.
        /// </summary>
        /// <param name="startPoint">The start point.</param>
        /// <param name="endPoint">The end point.</param>
        /// <param name="radius">The signed radius.</param>
        /// <returns><see cref="ProfileCircularArc"/> object.</returns>
        public static ProfileCircularArc CreateCircularArc(DPoint3d startPoint, DPoint3d endPoint, double radius)
        {
            // A positive radius tries direction -1 first, and a negative radius tries +1 first. If
            // that fails, the opposite direction is tried.
            int sign = radius > 0 ? -1 : 1;
            ProfileCircularArc arc1 = ProfileCircularArc.Create1(startPoint, endPoint, radius, sign);
            // Only a minor arc is accepted, meaning its absolute sweep is below pi. If neither
            // direction gives one, the method returns null.
            if (arc1 != null && Math.Abs(arc1.SweepAngle) < Math.PI)
                return arc1;
            ProfileCircularArc arc2 = ProfileCircularArc.Create1(startPoint, endPoint, radius, -sign);
            if (arc2 != null && Math.Abs(arc2.SweepAngle) < Math.PI)
                return arc2;
            return null;
        }

        /// <summary>
        /// Creates an instance of <see cref="ProfileCircularArc"/> given center, signed radius, start angle, and end angle.
        /// </summary>
        /// <param name="center">The center of the circle.</param>
        /// <param name="signedRadius">The signed radius.</param>
        /// <param name="startpar">start angle</param>
        /// <param name="endpar">end angle</param>
        /// <returns>
        /// <see cref="ProfileCircularArc"/> object.
        /// </returns>
        public static ProfileCircularArc CreateCircularArcByParameters(DPoint3d center, double signedRadius, double startpar, double endpar)
        {
            // This is a direct pass-through, so angle units and the sign convention are those of
            // ProfileCircularArc.
            return ProfileCircularArc.CreateByCenterSignedRadiusStartParameterEndParameter(center, signedRadius, startpar, endpar);

        }

        /// <summary>
        /// Creates the circular arc by tangents.
        /// </summary>
        /// <param name="vpi">The VPI.</param>
        /// <param name="leftTangent">left tangent vector.</param>
        /// <param name="rightTangent">right tangent vector.</param>
        /// <param name="radius">signed radius.</param>
        /// <returns><see cref="ProfileCircularArc"/> object</returns>
        public static ProfileCircularArc CreateCircularArcByTangents(DPoint3d vpi, DPoint3d leftTangent, DPoint3d rightTangent, double radius)
        {
            // This is a direct pass-through. The radius sign is interpreted by ProfileCircularArc.
            return ProfileCircularArc.CreateByVPILeftTangentRightTangetRadius(vpi, leftTangent, rightTangent, radius);
        }
    }
}

using System;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using BCUtil = Bentley.Cif.LinearGeometry.BCUtil;
namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// This class contain constants that are used in comparison. Is also has static methods that compare values according 
    /// </summary>
    public class ComparisonHelpers
    {
        /// <summary>
        /// Distance below FLT_EPSILON overflow etc... Value used to compare distances.
        /// </summary>
        public static double TRIMMING_LENGTH_TOLERANCE = 0.000001;
        /// <summary>
        /// Tolerance used to compare points.
        /// </summary>
        public static double POINT_TOLERANCE = 0.0001;
        /// <summary>
        /// Tolerance used to compare distance.
        /// </summary>
        public static double DISTANCE_TOLERANCE = 0.001;
        /// <summary>
        /// Tolerance used to compare direction.
        /// </summary>
        public static double DIRECTION_TOLERANCE = 0.001;
        /// <summary>
        /// Tolerance used to compare slope.
        /// </summary>
        public static double SLOPE_TOLERANCE = 0.00001;
        /// <summary>
        /// Tolerance used to compare stations. 
        /// </summary>
        public static double STATION_TOLERANCE = 0.0001;

        /// <summary>
        /// Compare if the distance between the two points are below a certain tolerance value.
        /// </summary>
        /// <param name="point1">Point 1.</param>
        /// <param name="point2">Point 2.</param>
        /// <returns>True if the points are near to each other.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool PointsNearEqual(DPoint3d point1, DPoint3d point2)
        {
            // Only X and Y are compared, so two points that differ in elevation alone still count
            // as equal within POINT_TOLERANCE.
            return point1.IsWithinToleranceXY(point2, POINT_TOLERANCE);
        }

        /// <summary>
        /// Function that tests if two distances are near equal within a specified tolerance value.
        /// </summary>
        /// <param name="distance1">Distance 1.</param>
        /// <param name="distance2">Distance 2.</param>
        /// <returns>True if is the distances are near equal.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool DistancesNearEqual(double distance1, double distance2)
        {
            // The tolerance is an absolute difference in distance units and does not scale with
            // the size of the distances.
            return BCUtil.EqualDouble(distance1, distance2, DISTANCE_TOLERANCE);
        }
        
        /// <summary>
        /// Get the distance tolerance value.
        /// </summary>
        public static double GetDistanceTolerance()
        {
            return DISTANCE_TOLERANCE;
        }
        
        /// <summary>
        /// Function that tests if two angles are directed equally within a specified tolerance value.
        /// </summary>
        /// <param name="direction1">Direction 1.</param>
        /// <param name="direction2">Direction 2.</param>
        /// <param name="directionTolerance">Direction tolerance.</param>
        /// <returns>True if is the directions are near equal.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool DirectionNearEqual(double direction1, double direction2, double directionTolerance)
        {
            // Goes through the same +-PI rule as the overload that uses DIRECTION_TOLERANCE, so
            // both overloads treat a heading of PI and one of -PI as the same.
            return NearEqualDirecions(direction1, direction2, directionTolerance);
        }
        
        /// <summary>
        /// Function that tests if two angles are directed equally within the static tolerance of ComparisonHelpers class.
        /// </summary>
        /// <param name="direction1">Direction 1.</param>
        /// <param name="direction2">Direction 2.</param>
        /// <returns>True if is the directions are near equal.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool DirectionNearEqual(double direction1, double direction2)
        {
            // Uses DIRECTION_TOLERANCE, so changing that public static field changes every caller
            // of this overload.
            return NearEqualDirecions(direction1, direction2, DIRECTION_TOLERANCE);
        }

        /// <summary>
        /// Special direction test since full turns can sometimes be 0 and 2*PI at the same time. This should only be used for normalized angles!
        /// </summary>
        /// <param name="normAngle1">The normalized angle 1.</param>
        /// <param name="normAngle2">The normalized angle 2.</param>
        /// <returns>True if normalized directions are near equal.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool NormalizedDirectionsNearEqual(double normAngle1, double normAngle2)
        {
            // Fast path for plain closeness. For example 1.0 and 1.0005 differ by 0.0005, which is
            // under 0.001.
            double val = Math.Abs(normAngle1 - normAngle2);
            if (val < DIRECTION_TOLERANCE)
                return true;

            // Special case since 360 and 0 degrees are the same thing.
            if (BCUtil.EqualDouble(0, normAngle1, DIRECTION_TOLERANCE))
            {
                // Measures the gap across the wrap when the first angle is about 0. For example
                // with normAngle1 = 0 and normAngle2 = 2*PI - 0.0004, val is 0.0004, so they count
                // as equal.
                val = 2 * Math.PI - normAngle2 + normAngle1;
            }
            else if (BCUtil.EqualDouble(0, normAngle2, DIRECTION_TOLERANCE))
            {
                // Mirror of the case above for when the second angle is about 0. It only helps
                // when the other angle is near 2*PI; otherwise val stays large and the result is
                // false.
                val = 2 * Math.PI - normAngle1 + normAngle2;
            }

            // If neither angle is near 0, val still holds the plain difference from the first
            // check, so the result is false here.
            if (val < DIRECTION_TOLERANCE)
                return true;

            return false;
        }
            
        /// <summary>
        /// Special direction test since +-PI is the same direction.
        /// </summary>
        /// <param name="direction1">Direction 1.</param>
        /// <param name="direction2">Direction 2.</param>
        /// <param name="directionTolerance">Dircetion tolerance.</param>
        /// <returns>Returns true if directions are near equal.</returns> 
        [return: MarshalAs(UnmanagedType.U1)]
        static bool NearEqualDirecions(double direction1, double direction2, double directionTolerance)
        {
            // Headings of +PI and -PI point the same way, so they are treated as equal even though
            // their difference is about 2*PI. No other wrap-around is handled, so for example
            // 0.0005 and 2*PI - 0.0005 compare as unequal.
            if (BCUtil.EqualDouble(Math.Abs(direction1), Math.PI, directionTolerance) && BCUtil.EqualDouble(Math.Abs(direction2), Math.PI, directionTolerance))
                return true;
                
            // Plain absolute comparison with no angle wrapping, so the inputs are expected to lie
            // in the same range.
            return BCUtil.EqualDouble(direction1, direction2, directionTolerance);
        }
            
        /// <summary>
        /// Function that tests if two slopes are near equal within a specified tolerance value.
        /// </summary>
        /// <param name="slope1">Slope 1.</param>
        /// <param name="slope2">Slope 2.</param>
        /// <param name="tolerance">Slope tolerance.</param>
        /// <returns>True if the slopes are near equal.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool SlopesNearEqual(double slope1, double slope2, double tolerance)
        {
            // Slopes are compared as a plain absolute difference, so the tolerance must be given
            // in slope units, not angle units.
            return BCUtil.EqualDouble(slope1, slope2, tolerance);
        }

        /// <summary>
        /// Function that tests if two slopes are near equal within the static tolerance of ComparisonHelpers class.
        /// </summary>
        /// <param name="slope1">Slope 1.</param>
        /// <param name="slope2">Slope 2.</param>
        /// <returns>True if the slopes are near equal.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool SlopesNearEqual(double slope1, double slope2)
        {
            // SLOPE_TOLERANCE is public and mutable, so this value is read at the time of each
            // call.
            double tolerance = SLOPE_TOLERANCE;
            return BCUtil.EqualDouble(slope1, slope2, tolerance);
        }

        /// <summary>
        /// Function that tests if two stations are near equal within the static tolerance of ComparisonHelpers class.
        /// </summary>
        /// <param name="station1">Station 1.</param>
        /// <param name="station2">Station 2.</param>
        /// <returns>True if the stations are near equal.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool StationsNearEqual(double station1, double station2)
        {
            // Stations are compared with an absolute difference of STATION_TOLERANCE (0.0001),
            // which is finer than DISTANCE_TOLERANCE (0.001).
            return BCUtil.EqualDouble(station1, station2, STATION_TOLERANCE);
        }

    }
}

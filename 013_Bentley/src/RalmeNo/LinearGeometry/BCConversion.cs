using System;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>Angle constants, the quadrant of a direction and unit conversions of the civil geometry.</summary>
    public static class BCConversion
    {
        public const double dc_pi = Math.PI;
        public const double dc_piover2 = Math.PI / 2.0;
        public const double dc_2pi = 2.0 * Math.PI;

        /// <summary>The quadrant (1 to 4, counterclockwise from the positive x axis) the direction lies in.</summary>
        public static int QuadrantNumber(double direction)
        {
            double angle = BCMath.NormalizeAngle(direction);
            return Math.Min(4, (int)(angle / dc_piover2) + 1);
        }

        /// <summary>US survey feet to meters (1200/3937 m a foot).</summary>
        public static double USfootToMeter(double feet)
        {
            return feet * 1200.0 / 3937.0;
        }
    }
}

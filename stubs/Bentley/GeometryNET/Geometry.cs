// Stand-in for the host geometry library's static helpers (Bentley.GeometryNET.Geometry): axis index wrapping and a
// guarded division of three numerators.
namespace Bentley.GeometryNET
{
    public static class Geometry
    {
        /// <summary>The axis index 0, 1 or 2 that the index names cyclically (3 is 0, -1 is 2).</summary>
        public static int Cyclic3dAxis(int axis)
        {
            int index = axis % 3;
            return index < 0 ? index + 3 : index;
        }

        /// <summary>
        /// Divides x, y and z by the denominator; false, leaving them unchanged, when the denominator is zero or so
        /// small against the numerators that the quotients would overflow.
        /// </summary>
        public static bool SafeDivideInPlace(ref double x, ref double y, ref double z, double denominator)
        {
            double numerator = System.Math.Max(System.Math.Abs(x), System.Math.Max(System.Math.Abs(y), System.Math.Abs(z)));
            if (denominator == 0.0 || System.Math.Abs(denominator) * 1.0e300 <= numerator)
                return false;
            x /= denominator;
            y /= denominator;
            z /= denominator;
            return true;
        }
    }
}

/*
 * Holds numeric helpers; Clamp limits a value to an inclusive range by checking the lower bound
 * first.
 */
namespace Bentley.DgnPlatform
    {
    //=======================================================================================
    //! Utility methods for math.
    //=======================================================================================
    internal static class MathUtilities
        {
        //-----------------------------------------------------------------------------------
        //! Clamps the input to be within the specified range.
        //-----------------------------------------------------------------------------------
        public static double Clamp (double value, double min, double max)
            {
            // Because min is checked first, min wins when min exceeds max; for example, Clamp(5,
            // 10, 0) returns 10.
            if (value <= min)
                return min;
            // A NaN value fails both comparisons and is returned unchanged.
            if (value >= max)
                return max;
            return value;
            }
        }
    }

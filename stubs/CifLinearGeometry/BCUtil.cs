// Stand-in for the civil engine's BCUtil (Bentley.Cif.LinearGeometry): the comparison helper the managed geometry
// calls, two values equal within a tolerance.
using System;

namespace Bentley.Cif.LinearGeometry
{
    public static partial class BCUtil
    {
        public static bool EqualDouble(double value1, double value2, double tolerance)
        {
            return Math.Abs(value1 - value2) <= tolerance;
        }
    }
}

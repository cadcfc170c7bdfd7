// The linear geometry's distance helpers (Bentley.RalmeNo.LinearGeometry.DistanceXYZ), as the geometry model
// calls them: it measures where a run of points starts and ends on its element from the first point's distance along.
using System;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Distances in plan (XY) and in space (XYZ).
    /// </summary>
    public static class DistanceXYZ
    {
        /// <summary>The plan distance between two distances along the same element.</summary>
        public static double GetDistanceXY(double distanceAlong, double otherDistanceAlong)
        {
            return Math.Abs(distanceAlong - otherDistanceAlong);
        }
    }
}

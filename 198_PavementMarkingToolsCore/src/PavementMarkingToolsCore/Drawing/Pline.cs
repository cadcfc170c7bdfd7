using Autodesk.AutoCAD.DatabaseServices;

namespace PavementMarkingToolsCore.Drawing
{
    /// <summary>
    /// Polyline helpers of the tool (declared nowhere in it): the bulge of a curve as a polyline segment, as the VB
    /// pavement-marking library's Pline.BulgeFromCurve computes it.
    /// </summary>
    public static class Pline
    {
        /// <summary>
        /// The tangent of a quarter of an arc's sweep (negative when clockwise); 0 for any other curve.
        /// </summary>
        public static double BulgeFromCurve(Curve baseCurve, bool clockwise)
        {
            double bulge = 0.0;
            if (baseCurve is Arc arcCurve)
            {
                // An arc that crosses angle 0 starts one turn lower, so the sweep stays positive.
                double arcAngle0 = arcCurve.StartAngle > arcCurve.EndAngle ? arcCurve.StartAngle - 2 * Math.PI : arcCurve.StartAngle;
                bulge = Math.Tan((arcCurve.EndAngle - arcAngle0) / 4);
                if (clockwise) bulge = -bulge;
            }
            return bulge;
        }
    }
}

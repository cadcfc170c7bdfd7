/*
 * Option variable kinds numbered 0 to 10 without gaps; None is zero, so an unset value names no
 * option.
 */
namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// private variable options for overrides
    /// </summary>
    public enum OverrideInternalOptionVariableType
    {
        None = 0,
        InterpolateTables = 1,
        PercentTransitionOnTangent = 2,
        UseSpiralLength = 3,
        LengthsAreTotalTransition = 4,
        TransitionType = 5,
        NonLinearCurveLength = 6,
        StartInsideLaneRotationWithOutside = 7,
        RunoutIsFixedLength = 8,
        RunoutLength = 9,
        RotatedLanes = 10,
    }
}

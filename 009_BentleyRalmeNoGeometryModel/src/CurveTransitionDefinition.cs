/*
 * Three choices numbered 1 to 3; the default zero is unnamed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum CurveTransitionDefinition
    {
        Length = 1,
        Deflection = 2,
        DeltaR = 3,
    }
}

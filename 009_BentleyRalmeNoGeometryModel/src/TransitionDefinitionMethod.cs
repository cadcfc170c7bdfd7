/*
 * None is zero, spiral choices 1 to 5 share the values of SpiralTransitionDefinition, and curve
 * choices are the CurveTransitionDefinition value plus 5; for example, CurveDeflection 7 is
 * Deflection 2 plus 5.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    // DEPRECATED - ExtendedTransitionDefinition used by Rule
    public enum TransitionDefinitionMethod
    {
        None = 0,
        SpiralLength = 1,
        SpiralParameter = 2,
        SpiralRL = 3,
        SpiralDeflection = 4,
        SpiralDeltaR = 5,
        CurveLength = 6,
        CurveDeflection = 7,
        CurveDeltaR = 8
    }
}

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// How a transition of a horizontal PI is defined.
    /// </summary>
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
        CurveDeltaR = 8,
    }
}

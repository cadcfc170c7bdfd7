/*
 * Matches members 1 to 5 of ArcArcTransitionDefinitionMethod by name and value, without its None.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum SpiralTransitionDefinition
    {
        Length = 1,
        Parameter = 2,
        RL = 3,
        Deflection = 4,
        DeltaR = 5,
    }
}

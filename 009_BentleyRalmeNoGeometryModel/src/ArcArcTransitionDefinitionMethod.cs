/*
 * Six choices numbered 1 to 6, so a default zero matches no member.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ArcArcTransitionDefinitionMethod
    {
        Length = 1,
        Parameter = 2,
        RL = 3,
        Deflection = 4,
        DeltaR = 5,
        None = 6,
    }
}

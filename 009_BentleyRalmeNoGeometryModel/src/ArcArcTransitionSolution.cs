/*
 * Four left and right pairings numbered 1 to 4; zero names none of them.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ArcArcTransitionSolution
    {
        LeftLeft = 1,
        LeftRight = 2,
        RightLeft = 3,
        RightRight = 4,
    }
}

/*
 * Six modes from 0 to 5 in left and right pairs: even values are Left, odd values are Right.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public enum EndConditionExceptionsMode
    {
        OverrideLeft = 0,
        OverrideRight = 1,
        TransitionLeft = 2,
        TransitionRight = 3,
        BackboneOnlyLeftSide = 4,
        BackboneOnlyRightSide = 5,
    }
}

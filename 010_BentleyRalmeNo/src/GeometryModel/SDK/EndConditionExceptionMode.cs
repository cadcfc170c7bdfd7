namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Side and kind of an end condition exception (as the engine reports it).
    /// </summary>
    public enum EndConditionExceptionMode
    {
        OverrideLeft = 0,
        OverrideRight = 1,
        TransitionLeft = 2,
        TransitionRight = 3,
        BackboneOnlyLeftSide = 4,
        BackboneOnlyRightSide = 5,
    }
}

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// How a superelevation transition's slope is constrained.
    /// </summary>
    public enum SuperElevationSlopeConstraintType
    {
        None,
        CrossSlope,
        MirrorCrossSlope,
        MatchSuperElevation,
        VectorSlope,
    }
}

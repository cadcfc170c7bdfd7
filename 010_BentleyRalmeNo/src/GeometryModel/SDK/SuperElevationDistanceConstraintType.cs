namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// How a superelevation transition's distance is constrained.
    /// </summary>
    public enum SuperElevationDistanceConstraintType
    {
        None,
        DistanceOffset,
        VectorSlope,
    }
}

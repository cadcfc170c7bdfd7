namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Kind of value a parametric constraint sets.
    /// </summary>
    public enum ParametricConstraintType
    {
        PCDistance = 1,
        PCSlope = 2,
        PCAngle = 3,
        PCSurface = 4,
    }
}

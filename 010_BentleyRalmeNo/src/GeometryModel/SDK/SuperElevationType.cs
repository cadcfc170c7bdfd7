namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Role of a superelevation lane.
    /// </summary>
    public enum SuperElevationType
    {
        Primary,
        Auxiliary,
    }
}

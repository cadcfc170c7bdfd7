namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// How stationing is laid along an alignment.
    /// </summary>
    public enum StationingMethod
    {
        ByDistance = 0,
        ByStation = 1,
    }
}

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// What an end condition seeks.
    /// </summary>
    public enum EndConditionTargetType
    {
        Surface = 0,
        Elevation = 1,
        Feature = 2,
        Style = 3,
    }
}

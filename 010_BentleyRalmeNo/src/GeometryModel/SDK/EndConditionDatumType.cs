namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// What an end condition's benching datum is measured from.
    /// </summary>
    public enum EndConditionDatumType
    {
        Surface = 0,
        Elevation = 1,
    }
}

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Edge a superelevation section pivots about.
    /// </summary>
    public enum PivotEdgeType
    {
        LeftEdge = 0,
        RightEdge = 1,
    }
}

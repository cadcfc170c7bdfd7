namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// The vertical curve at a vertical PI, handed to a profile built from PIs.
    /// </summary>
    public class VerticalCurveInfo
    {
    }
}

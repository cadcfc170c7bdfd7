namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Direction a point control acts in.
    /// </summary>
    public enum PointControlMode
    {
        Horizontal = 0,
        Vertical = 1,
        Both = 2,
    }
}

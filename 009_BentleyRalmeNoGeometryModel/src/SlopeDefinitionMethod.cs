namespace Bentley.RalmeNo.GeometryModel
{
    // new for implicit and variable complex slope rule
    public enum SlopeDefinitionMethod
    {
        /// <summary>
        /// Crossfall is zero and so is the default. The first two values match
        /// SlopeOffsetDefinitionMethod.
        /// </summary>
        Crossfall = 0,
        VerticalOffset = 1,
        Spline = 2,
    }
}

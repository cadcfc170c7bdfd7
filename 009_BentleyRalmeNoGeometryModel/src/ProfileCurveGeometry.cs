namespace Bentley.RalmeNo.GeometryModel
{
    public enum ProfileCurveGeometry
    {
        /// <summary>
        /// Parabola is zero and so is the default.
        /// </summary>
        Parabola = 0,
        ArcOfCircle = 1,
    }
}

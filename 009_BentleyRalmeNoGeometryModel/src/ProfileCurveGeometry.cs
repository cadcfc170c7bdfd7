namespace Bentley.RalmeNo.GeometryModel
{
    public enum ProfileCurveGeometry
    {
        /// <summary>
        /// Parabola is zero and so is the default.
        /// </summary>
        Parabola = 0,
        ArcOfCircle = 1,
        // The names the rules and the existing-geometry helper also give the two.
        VerticalParabola = Parabola,
        ParabolaPerVcParameter = Parabola,
        CircularArc = ArcOfCircle,
    }
}

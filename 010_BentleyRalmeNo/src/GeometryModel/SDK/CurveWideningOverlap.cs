namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// How overlapping curve widenings are resolved.
    /// </summary>
    public enum CurveWideningOverlap
    {
        ShortenTransitionLengths = 0,
        ShiftMaxWideningPointsOntoCurves = 1,
    }
}

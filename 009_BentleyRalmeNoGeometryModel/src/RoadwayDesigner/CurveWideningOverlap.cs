/*
 * Two overlap choices; the zero default is ShortenTransitionLengths.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public enum CurveWideningOverlap
    {
        ShortenTransitionLengths = 0,
        ShiftMaxWideningPointsOntoCurves = 1,
    }
}

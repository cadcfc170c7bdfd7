/*
 * Zero is Success; one is CannotInsertRadius.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum PolygonVertextEvaluationStatus
    {
        Success = 0,
        CannotInsertRadius = 1
    }
}

/*
 * Zero is Success; the single failure code is 1.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ProfileByPIVetextEvaluationStatus
    {
        Success = 0,
        CannotInsertParabola = 1,
    }
}

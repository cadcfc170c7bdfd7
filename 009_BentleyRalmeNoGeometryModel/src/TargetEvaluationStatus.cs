/*
 * Clean aliases Accepted, so both are zero and compare equal.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum TargetEvaluationStatus
    {
        Accepted = 0,
        Rejected = 1,
        Clean = Accepted,
    }
}

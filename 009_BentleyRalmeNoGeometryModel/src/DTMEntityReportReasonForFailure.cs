/*
 * Failure reasons with None at zero; no member has 2, so the codes jump from 1 to 3.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum DTMEntityReportReasonForFailure
    {
        None = 0,
        DefinedProfileOnElement = 1,
        InvalidGeometryType = 3,
        CannotFindElementInRule = 4,
        CannotAdjustPlanGeometry = 5,
    }
}

/*
 * Four range modes from 0 to 3; MatchTemplateRange is the zero default.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public enum ExistingGroundRangeMode
    {
        MatchTemplateRange = 0,
        MatchExistingLinearGeometry = 1,
        MatchExistingGeometryAspects = 2,
        FixedOffsets = 3,
    }
}

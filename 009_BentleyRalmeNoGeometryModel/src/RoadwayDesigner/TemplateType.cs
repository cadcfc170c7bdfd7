/*
 * TemplateAndEndCondition is zero, the default; the others are 1 and 2.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public enum TemplateType
    {
            TemplateAndEndCondition = 0,
            Template = 1,
            EndCondition = 2
     }
}

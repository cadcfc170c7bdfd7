/*
 * ExamineAllCrossSectionPoints is zero, the default; ExamineTemplatePointsOnly is one.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public enum SolutionOptionMode
    {
          ExamineAllCrossSectionPoints = 0,
          ExamineTemplatePointsOnly    = 1
     }
}

/*
 * Three target kinds from 0 to 2; Surface is the zero default.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
       public enum TargetAliasType
       {
            Surface = 0,
            Horizontal_Alignment = 1,
            Vertical_Alignment = 2
      }
}

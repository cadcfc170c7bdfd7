/*
 * Six categories numbered 0 to 5; None is the default.
 */
namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    public enum RoadCategory
    {
     None = 0,
     Urban = 1,
     ExtraUrban = 2,
     Lanes2x2 = 3,
     Lanes3lanes2 = 4,
     Lanes2 = 5
   }
}

/*
 * Eight space kinds numbered 0 to 7 without gaps; PlanSpace is zero and therefore the default of
 * an unset field.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum GeometricSpaceType
    {
        PlanSpace = 0,
        LongSectionSpace = 1,
        CrossSectionSpace = 2,
        ThreeDSpace = 3,
        DynamicCrossSectionSpace = 4,
        CrossSectionDrawingSpace = 5,
        SuperElevationSpace = 6,
        LinearAssociatedSpace = 7,
    }
}

/*
 * Two criteria; None is zero and SpecificOnly is one.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum EntitiesNestedInParentGeometricEntitiesCriteria
    {
        None = 0,
        SpecificOnly = 1,
    }
}

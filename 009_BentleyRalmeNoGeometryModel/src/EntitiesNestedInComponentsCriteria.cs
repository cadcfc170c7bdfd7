/*
 * Three criteria from 0 to 2; Exclude is zero, so it is the default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum EntitiesNestedInComponentsCriteria
    {
        Exclude = 0,
        Include = 1,
        SpecificOnly = 2,
    }
}

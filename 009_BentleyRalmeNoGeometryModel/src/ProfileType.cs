/*
 * Three choices from 0 to 2; Active is the default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    // DEPRECATED
    public enum ProfileType
    {
        Active = 0,
        Inner = 1,
        Outer = 2
    }
}

/*
 * Each constraint kind has an explicit value from 0 to 10, so these numbers stay the same even if
 * members are reordered.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Kind of a template point constraint.
    /// </summary>
    public enum ConstraintType
    {
        /// <summary>
        /// Zero is the default value of any ConstraintType field that is never assigned, so such a
        /// field reads as None.
        /// </summary>
        None = 0,
        Horizontal = 1,
        Vertical = 2,
        Slope = 3,
        VectorOffset = 4,
        HorizontalMaximum = 5,
        HorizontalMinimum = 6,
        VerticalMaximum = 7,
        VerticalMinimum = 8,
        ProjectToSurface = 9,
        AngleDistance = 10,
    }
}

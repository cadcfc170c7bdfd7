/*
 * The members carry no explicit values, so they number 0 (Linear) to 7 in declaration order, and
 * inserting one shifts every later value.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Shape of a superelevation transition.
    /// </summary>
    public enum SuperElevationTransitionType
    {
        /// <summary>
        /// Zero, the default of any unset field of this type.
        /// </summary>
        Linear,
        Parabolic,
        ReverseParabolic,
        ReverseBiquadratic,
        ReverseCubic,
        ReverseParabolicSymmetrical,
        ReverseParabolicNonSymmetrical1,
        ReverseParabolicNonSymmetrical2,
    }
}

/*
 * Names the ten outcome codes of a location validity check, one of them Ok.
 */
namespace Bentley.Services.Core.LinearReferencing
{
    /// <summary>
    /// Represents result types for <see cref="LinearReferencingSystem.IsValidPreparedLocation"/>
    /// </summary>
    public enum LocationValidity
    {
        /// <summary>
        /// Values are implicit, so InvalidPoint is zero, which is also the default of an unset
        /// field.
        /// </summary>
        InvalidPoint,
        OffsetPointOnly,
        FeatureDoesNotExist,
        InvalidStation,
        InvalidStationOffsetCombination,
        PointsDoNotMatch,
        Ok,
        LocationIsNull,
        InvalidAnchorPoint,
        ComplexOffsetDoesNotMatch
    }
}

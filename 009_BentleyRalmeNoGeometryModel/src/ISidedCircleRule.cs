/*
 * Exposes the side option of a circle, typed by CircleRule.CircleSide.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Objects;

    public interface ISidedCircleRule
    {
        OptionEntry<CircleRule.CircleSide> Side { get; }
    }
}

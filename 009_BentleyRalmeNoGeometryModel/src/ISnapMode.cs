/*
 * Exposes a snap position type and two referenced geometric entities.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public interface ISnapMode
    {
        SnapPositionType SnapMode { get; }

        GeometricEntity Reference1 { get; }

        GeometricEntity Reference2 { get; }
    }
}

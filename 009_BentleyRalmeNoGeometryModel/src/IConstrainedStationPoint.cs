/*
 * A station point that also exposes its constrained 2D point entity.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public interface IConstrainedStationPoint : IStationPoint
    {
        ConstrainedPointEntity2d StationConstrainedPoint { get; }
    }
}

/*
 * Exposes a sequence of station points.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System.Collections.Generic;

    public interface IStationPoints
    {
        IEnumerable<IStationPoint> StationPoints { get; }
    }
}

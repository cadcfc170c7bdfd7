/*
 * A plain mutable pair of a region index and a station.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public class StationRegion
	{
		public int RegionIndex;

		public double Station;
	}
}

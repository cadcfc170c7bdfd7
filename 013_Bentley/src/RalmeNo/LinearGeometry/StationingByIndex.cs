namespace Bentley.RalmeNo.LinearGeometry
{
	/// <summary>
	/// Stationing with regions identified by index. All lengths are in internal units of the underlying alignment.
	/// </summary>
	public class StationingByIndex : Stationing
	{
        /// <summary>
        /// Initializes a new instance of the <see cref="StationingByIndex"/> class.
        /// </summary>
        /// <param name="totalLength">The total length.</param>
		public StationingByIndex(double totalLength) : base(totalLength, false) {}

        /// <summary>
        /// Add station region equation.
        /// </summary>
        /// <param name="absoluteStation">The absolute station where region begins.</param>
        /// <param name="equivalentStation">The station in the new region in the beginning of the region.</param>
        public void Add(double absoluteStation, double equivalentStation)
        {
            // This calls the base overload without a name, because this stationing was created
            // with names disabled.
            base.Add(absoluteStation, equivalentStation);
        }

		/// <summary>
		/// Get station region along with name using absolute station.
		/// </summary>
		/// <param name="absoluteStation">The absolute station.</param>
		/// <param name="epsilon">The epsilon.</param>
		/// <returns>Station region by index</returns>
		public new StationRegionByIndex GetStationRegionFromAbsStation(double absoluteStation, double epsilon)
		{
			// The base result already carries the region index, so it is repackaged unchanged. The
			// variable name is misleading.
			var srByName = base.GetStationRegionFromAbsStation(absoluteStation, epsilon);
			return new StationRegionByIndex(srByName.Station, srByName.Region);
		}

		/// <summary>
		/// Get station region along with name using absolute station.
		/// </summary>
		/// <param name="absoluteStation">The absolute station.</param>
		/// <returns>Station region by index</returns>
		public new StationRegionByIndex GetStationRegionFromAbsStation(double absoluteStation)
		{
			// Same as the epsilon overload, but the base class's default tolerance is used.
			var srByName = base.GetStationRegionFromAbsStation(absoluteStation);
			return new StationRegionByIndex(srByName.Station, srByName.Region);
		}

		/// <summary>
		/// Returns absolute station for dynamic station.
		/// </summary>
		/// <param name="stationRegion">Description containing normal station and region index.</param>
		/// <returns>The absolute station.</returns>
		public double GetAbsStationFromStationRegion(StationRegionByIndex stationRegion)
		{
			// The public index-based type is converted to the base StationRegion so the base
			// lookup can be reused.
			var sr = new StationRegion(stationRegion.Station, stationRegion.RegionIndex);
			return GetAbsStationFromStationRegion(sr);
		}

		/// <summary>
		/// Returns absolute station for dynamic station.
		/// Global station may sometimes be placed directly between two equations
		/// </summary>
		/// <param name="stationRegion">Description containing normal station and region index.</param>
		/// <returns>The absolute station.</returns>
		public double GetAbsStationFromStationRegionAllowNoRegion(StationRegionByIndex stationRegion)
		{
			var sr = new StationRegion(stationRegion.Station, stationRegion.RegionIndex);
			// The FixRegion variant tolerates a station that falls between two equations, where
			// the strict variant may not find a containing region.
			return GetAbsStationFromStationRegionFixRegion(sr);
		}

		/// <summary>
		/// Gets indexes of regions that contain the specified station.
		/// </summary>
		/// <param name="station">station.</param>
		/// <returns>Array of indexes (can be more than one if station belongs to multiple regions).</returns>
		public new int[] GetRegionsContainingStation(double station)
		{
			// Overlapping regions can both contain a station, so more than one index may be
			// returned.
			return base.GetRegionsContainingStation(station);
		}

        /// <summary>
        /// Gets the starting absolute station  for region specified by region index.
        /// </summary>
        /// <param name="stationRegion">The station region.</param>
        /// <returns>Absolute station where region begins.</returns>
        public double GetRegionsStartingAbsoluteStation(StationRegionByIndex stationRegion)
        {
            // Only the region index selects the result. The station is carried along to build the
            // StationRegion.
            var sr = new StationRegion(stationRegion.Station, stationRegion.RegionIndex);
            return GetRegionsStartingAbsoluteStation(sr);
        }

        /// <summary>
        /// Gets the starting normal station for region
        /// </summary>
        /// <param name="stationRegion">The station region.</param>
        /// <returns> station where region begins (the beginning normal station of the station region).</returns>
        public double GetRegionsStartingStation(StationRegionByIndex stationRegion)
        {
            // This returns the normal station at the start of the indexed region, not its absolute
            // station.
            var sr = new StationRegion(stationRegion.Station, stationRegion.RegionIndex);
            return GetRegionsStartingStation(sr);
        }

    };
}

namespace Bentley.RalmeNo.LinearGeometry
{
	/// <summary>
	/// Use this class for managing stations along an alignment. Specifically, you can use it to perform the
	/// following operations:
	/// 1. Establish regions by creating equations. Regions are the areas delineated by the equations you create.
    /// Initially there are no equations and the LinearElement itself is the only region. You can create one or any number
    /// of equations between the start and end points.
	/// 2. Get information about the regions you create by name or index.
	/// 3. Transform absolute stations into normal (or "dynamic") stations and vice-versa. Absolute stations are
	///    measured starting from the beginning of the line element to the end. Normal stations are
	///    what you commonly see on alignments and begin at zero after every equation.
	/// 4. Compute the length of the line element.
	/// </summary>
	/// <remarks>
	/// Region adjacent to the BCurve must be named "Along". Next region (normally used to refer to arc)
	/// will be named "Arc".	
	/// Read-Make-Write Rule:
	/// A station region can only be added to a Stationing object if it is located beyond the end
	/// of the last station region (currently only initial stationin available). This feature prevents
	/// confusion if Stationing::GetStationRegionFromName is called on the fly while a user is
	/// entering or editing alignment data. For example, if you're editing stationing region 101 and then
	/// decide to change its starting absolute station to the point where 101 begins minus its length, you
	/// create a new stationing region 101 that overlaps the old station 101.
	/// Now if you write code
	/// Stationing::GetStationRegionFromName.
	/// The Stationing::GetStationRegionFromName function will not be able to determine if 101 at
	/// start station = "xxx" means the old or the newly added region 101. This can be confusing to a
	/// user especially where the region currently in the station station equatyion is shorter than
	/// the newly specified length.
	/// 
	/// </remarks>	
	/// <example>
	/// C++ Example:
	/// <code source="/Mstnsdk/ODSharedSourceSamples/AlignmentSamples/AlignmentCompositor_samples/LinearGeometry/Region.cpp" region="createregion" lang="C++" title="Class constructor">
	/// </code>
	/// C++ Exanple:
	/// <code source="/Mstnsdk/ODSharedSourceSamples/AlignmentSamples/AlignmentCompositor_samples/LinearGeometry/Region.cpp" region="GetAbsStationFromStationRegion" lang="C++" title="GetAbsStationFromStationRegion">
	/// </code>
	/// </example>
	/// <seealso cref="Bentley.RalmeNo.LinearGeometry.Stationing"/>
	public class StationingByName : Stationing
	{
        /// <summary>
        /// Initializes a new instance of the <see cref="StationingByName"/> class.
        /// </summary>
        /// <param name="totalLength">The total length.</param>
		public StationingByName(double totalLength) : base(totalLength, true) {}

        /// <summary>
        /// Add station region equation.
        /// </summary>
        /// <param name="absoluteStation">The absolute station where region begins.</param>
        /// <param name="equivalentStation">The station in the new region in the beginning of the region.</param>
        /// <param name="name">The name of the region.</param>
        public void Add(double absoluteStation, double equivalentStation, string name)
        {
            // Names are enabled for this stationing, so every equation is added together with its
            // region name.
            base.Add(absoluteStation, equivalentStation, name);
        }

		/// <summary>
		/// Get station region along with name using absolute station.
		/// </summary>
		/// <param name="absoluteStation">The absolute station.</param>
		/// <param name="epsilon">The epsilon.</param>
		/// <returns>Station region by name.</returns>
		public new StationRegionByName GetStationRegionFromAbsStation(double absoluteStation, double epsilon)
		{
			// The base lookup works by index, so a second call maps the index to its name. The
			// result is only as valid as that index.
			var stationRegionByIndex = base.GetStationRegionFromAbsStation(absoluteStation, epsilon);
			var regionName = base.GetRegionNameFromIndex(stationRegionByIndex.Region);
			return new StationRegionByName(stationRegionByIndex.Station, regionName);
		}

		/// <summary>
		/// Get station region along with name using absolute station.
		/// </summary>
		/// <param name="absoluteStation">The absolute station.</param>
		/// <returns>Station region by name.</returns>
		public new StationRegionByName GetStationRegionFromAbsStation(double absoluteStation)
		{
			// This is the same index-to-name mapping as the epsilon overload, using the default
			// tolerance.
			var stationRegionByIndex = base.GetStationRegionFromAbsStation(absoluteStation);
			var regionName = base.GetRegionNameFromIndex(stationRegionByIndex.Region);
			return new StationRegionByName(stationRegionByIndex.Station, regionName);
		}

		/// <summary>
		/// Gets the beginning station of the region containing the station specified at a given absolute station.
		/// For the three station equations
		/// 0 + 022.5 = "Along" 1275 + 045
		/// 13 + 067.5 = "Station Region 2" 225.
		/// 28 + 067.5 = "Station Region 3" 0
		/// 0 + 022.5 is absolute station.
		/// For absolute station = 0 + 022.5, GetNormalStationAtAbsoluteStation returns 1275 + 00, and
		/// GetRegionsStartingStationFromAbsStation("Along") returns 1275 + 00.
		/// </summary>
		/// <param name="absoluteStation">The absolute station.</param>
		/// <returns>Station in the station equation if -1.0 is error.</returns>
		public new double GetRegionsStartingStationFromAbsStation(double absoluteStation)
		{
			// This is a pass-through. According to the documentation, -1.0 signals an error, so
			// callers must test for it before using the value.
			return base.GetRegionsStartingStationFromAbsStation(absoluteStation);
		}

		/// <summary>
		/// Returns the length of the whole Alignment by summing the lengths of all regions from start to the specified absolute station.
		/// The length is affected by overlapping regions, local staions. See Stationing class description for details.
		/// </summary>
		/// <param name="absoluteStation">The absolute station.</param>
		/// <returns>Length in UORs, or a negative number (epsilon) if the station equation before the station cannot be found.</returns>
		public new double GetRegionsLengthFromStartToAbsStation(double absoluteStation)
		{
			// This is a pass-through. According to the documentation, a negative return means no
			// preceding equation was found, so it is not a length.
			return base.GetRegionsLengthFromStartToAbsStation(absoluteStation);
		}

        /// <summary>
        /// Gets the starting absolute station  for region specified by region name.
        /// </summary>
        /// <param name="stationRegion">The station region.</param>
        /// <returns>Absolute station where region begins.</returns>
        public double GetRegionsStartingAbsoluteStation(StationRegionByName stationRegion)
        {
            // The name is resolved to an index first. Duplicate or unknown names therefore resolve
            // however GetRegionIndexFromName decides.
            var sr = new StationRegion(stationRegion.Station, GetRegionIndexFromName(stationRegion.RegionName));
            return GetRegionsStartingAbsoluteStation(sr);
        }

        /// <summary>
        /// Gets the starting normal station for region
        /// </summary>
        /// <param name="stationRegion">The station region.</param>
        /// <returns> station where region begins (the beginning normal station of the station region).</returns>
        public double GetRegionsStartingStation(StationRegionByName stationRegion)
        {
            // This uses the same name-to-index conversion. The station value does not affect which
            // region is selected.
            var sr = new StationRegion(stationRegion.Station, GetRegionIndexFromName(stationRegion.RegionName));
            return GetRegionsStartingStation(sr);
        }

        /// <summary>
        /// Returns absolute station for dynamic station.
        /// </summary>
        /// <param name="stationRegion">Description containing normal station and region name.</param>
        /// <returns>The absolute station.</returns>
        public double GetAbsStationFromStationRegion(StationRegionByName stationRegion)
        {
            // The name is converted to an index before the strict absolute-station lookup.
            var sr = new StationRegion(stationRegion.Station, GetRegionIndexFromName(stationRegion.RegionName));
            return GetAbsStationFromStationRegion(sr);
        }

        /// <summary>
        /// Returns absolute station for dynamic station.
        /// Global station may sometimes be placed directly between two equations
        /// </summary>
        /// <param name="stationRegion">Description containing normal station and region name.</param>
        /// <returns>The absolute station.</returns>
        public double GetAbsStationFromStationRegionAllowNoRegion(StationRegionByName stationRegion)
        {
            // The name is converted to an index, then the tolerant FixRegion lookup is used for
            // stations that fall between equations.
            var sr = new StationRegion(stationRegion.Station, GetRegionIndexFromName(stationRegion.RegionName));
            return GetAbsStationFromStationRegionFixRegion(sr);
        }


		/// <summary>
		/// Returns the region name using region index.
		/// </summary>
		/// <param name="index">Index of region'</param>
		/// <returns>Name.</returns>
		public string GetRegionNameFromIndex(int index)
		{
			// This explicit base call exposes the name lookup publicly. The valid index range is
			// whatever the base accepts.
			return base.GetRegionNameFromIndex(index);
		}
	};
}

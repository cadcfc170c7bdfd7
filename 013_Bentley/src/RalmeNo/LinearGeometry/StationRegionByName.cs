namespace Bentley.RalmeNo.LinearGeometry
{
	/// <summary>
	/// A combination of region name (string) and the station along the region.
	/// </summary>
	public class StationRegionByName
	{
		/// <summary>
		/// Internal variables for the public properties
		/// </summary>
		double m_Station;
        /// <summary>
        /// The m_ region
        /// </summary>
		string m_Region;

        /// <summary>
        /// Initializes a new instance of the <see cref="StationRegionByName"/> class.
        /// </summary>
        /// <param name="station">The station.</param>
        /// <param name="regionName">Region name.</param>
		public StationRegionByName(double station, string regionName) 
		{
			// The name is stored unchecked and may be null. Callers that convert it to an index
			// get whatever GetRegionIndexFromName returns.
			this.m_Station = station;
			this.m_Region = regionName;
		}

		/// <summary>
		/// Station value.
		/// </summary>
        /// <value>
        /// The station.
        /// </value>
		public double Station { get { return m_Station; } }

		/// <summary>
		/// RegionName
		/// </summary>
        /// <value>
        /// The name of the region.
        /// </value>
		public string RegionName { get { return m_Region; } }
	};
}

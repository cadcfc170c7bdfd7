namespace Bentley.RalmeNo.LinearGeometry
{
	/// <summary>
	/// A combination of region index (int) and the station along the region.
	/// </summary>
	public class StationRegionByIndex
	{
		/// <summary>
		/// Internal variables for the public properties
		/// </summary>
		private double m_Station;
		/// <summary>
		/// The region index is stored as given. Its range is not checked here.
		/// </summary>
		private int m_Region;

        /// <summary>
        /// Initializes a new instance of the <see cref="StationRegionByIndex"/> class.
        /// </summary>
        /// <param name="station">The station.</param>
        /// <param name="regionIndex">Region index.</param>
		public StationRegionByIndex(double station, int regionIndex) 
		{
			// The station is a normal station measured within the region, not an absolute station.
			this.m_Station = station;
			this.m_Region = regionIndex;
		}

		/// <summary>
		/// Station value.
		/// </summary>
        /// <value>
        /// The station.
        /// </value>
		public double Station { get { return m_Station; } }

		/// <summary>
		/// RegionIndex
		/// </summary>
        /// <value>
        /// The index of the region.
        /// </value>
		public int RegionIndex { get { return m_Region; } }
	};
}

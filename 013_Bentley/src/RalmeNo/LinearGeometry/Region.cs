namespace Bentley.RalmeNo.LinearGeometry
{
	/// <summary>
	/// Use this class to represent a station region. All lengths are in internal units of the underlying alignment.
	/// </summary>
        public class Region
        {
		/// <summary>
		/// Internal variables for the public properties
		/// </summary>
		private double m_absoluteStation;
		/// <summary>
		/// The start and end stations are stored as given. No ordering between them, and no
		/// relation to the absolute station, is enforced.
		/// </summary>
		private double m_startStation;
		private double m_endStation; 

		/// <summary>
		/// Initializes a new instance of the <see cref="Region" /> class.
		/// </summary>
		/// <param name="absoluteStation">Absolute station.</param>
		/// <param name="startStation">Start station of a region.</param>
		/// <param name="endStation">End station of the region.</param>
		public Region(double absoluteStation, double startStation, double endStation) 
		{ 
			// Fields are assigned in a different order from the parameters, but each field
			// receives its matching argument.
			this.m_absoluteStation = absoluteStation;
			this.m_endStation = endStation;
			this.m_startStation = startStation;
		}

		/// <summary>
		/// Gets the absolute station.
		/// </summary>
        /// <value>
        /// The absolute station.
        /// </value>
		public double AbsoluteStation { get { return m_absoluteStation; } }

		/// <summary>
		/// Gets the start station.
		/// </summary>
        /// <value>
        /// The start station.
        /// </value>
		public double StartStation { get { return m_startStation; } }

		/// <summary>
		/// Gets the end station.
		/// </summary>
        /// <value>
        /// The end station.
        /// </value>
		public double EndStation { get { return m_endStation; } }
	};
}

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// A single station / cross slope pair with a pivot edge.
    /// </summary>
    public class SuperElevationStationPoint
    {
        /// <summary>
        /// Stored exactly as given; no range check is made, so negative, NaN or infinite values
        /// pass through.
        /// </summary>
        private double m_station;
        private double m_crossSlope;
        private PivotEdgeType m_pivotEdge;

        /// <summary>
        /// Creates a new station/cross slope point.
        /// </summary>
        /// <param name="station">The station value</param>
        /// <param name="crossSlope">The cross slope value</param>
        /// <param name="pivot">The edge to pivot around</param>
        public SuperElevationStationPoint(double station, double crossSlope, PivotEdgeType pivot)
        {
            // Assigning through the properties keeps construction and later edits on the same
            // path. Instances stay mutable, so a shared point changes for every holder.
            this.Station = station;
            this.CrossSlope = crossSlope;
            this.PivotType = pivot;
        }

        /// <summary>
        /// Station value
        /// </summary>
        public double Station
        {
            get
            {
                return this.m_station;
            }
            set
            {
                this.m_station = value;
            }
        }

        /// <summary>
        /// Cross slope value
        /// </summary>
        public double CrossSlope
        {
            get
            {
                return this.m_crossSlope;
            }
            set
            {
                this.m_crossSlope = value;
            }
        }

        /// <summary>
        /// Edge to pivot around
        /// </summary>
        public PivotEdgeType PivotType
        {
            get
            {
                return this.m_pivotEdge;
            }
            set
            {
                this.m_pivotEdge = value;
            }
        }
    }
}

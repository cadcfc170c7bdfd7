using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Station of a station parameter
    /// </summary>
    public class StationParameter : Parameter
    {
        /// <summary>
        /// Holds any double; no range or sign check is applied, so negative stations and repeated
        /// values are accepted as given.
        /// </summary>
        private double m_station;

        /// <summary>
        /// Station proterty
        /// </summary>
        public double Station
        {
            get { return m_station; }
            set
            {
                m_station = value;
            }
        }
        
        /// <summary>
        /// Default constructor
        /// </summary>
        protected StationParameter()
        : base()
        {

        }

        /// <summary>
        /// Creates a new station parameter
        /// </summary>
        /// <returns></returns>
        internal static StationParameter Create()
        {
            // Starts with the station at 0 until Station is set.
            return new StationParameter();
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="station"></param>
        public StationParameter(double station)
        {
            // Unlike the protected constructor, this one goes straight to the station and does not
            // name base().
            m_station = station;
        }
    }
}

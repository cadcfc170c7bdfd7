namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    ///   Options that contain information for displaying the speed table entry
    /// </summary>
    public class SpeedTableEntry
    {
        /// <summary>
        /// One row of a speed table, holding the speed and the required and relaxed distances that
        /// belong to it.
        /// </summary>
        private double m_speed;
        /// <summary>
        /// The two distances are stored apart, and nothing here makes the relaxed distance smaller
        /// than the required one.
        /// </summary>
        private double m_sightDistance;
        private double m_relaxedDistance;

        #region public properties

        /// <summary>
        /// Gets or sets the Speed
        /// </summary>
        public double Speed
        {
            get { return m_speed; }
            set { m_speed = value; }
        }

        /// <summary>
        /// Gets or sets the Sight Distance
        /// </summary>
        public double SightDistance
        {
            get { return m_sightDistance; }
            set { m_sightDistance = value; }
        }

        /// <summary>
        /// Gets or sets the Relaxed Distance
        /// </summary>
        public double RelaxedDistance
        {
            get { return m_relaxedDistance; }
            set { m_relaxedDistance = value; }
        }

        #endregion

        /// <summary>
        /// All three values start at zero until they are set.
        /// </summary>
        public SpeedTableEntry()
        { }
    }
}

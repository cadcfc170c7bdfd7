namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    ///   Options that contain information for displaying the Braking coefficient 
    /// </summary>
    public class FrenchBrakingCoefficient
    {
        /// <summary>
        /// A speed paired with its braking coefficient. Both start at zero.
        /// </summary>
        private double m_speed;
        private double m_brakingCoeff;
        /// <summary>
        /// Gets or sets the Speed
        /// </summary>
        public double Speed
        {
            get { return m_speed; }
            set { m_speed = value; }
        }
        /// <summary>
        /// gets or sets the BrakingCoefficient
        /// </summary>
        public double BrakingCoefficient
        {
            // Stored without a range check. A zero coefficient is kept as given.
            get { return m_brakingCoeff; }
            set { m_brakingCoeff = value; }
        }

        public FrenchBrakingCoefficient()
        { }
    }
}

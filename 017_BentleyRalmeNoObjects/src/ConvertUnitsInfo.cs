namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Provides information about the converted units. Consumer can modify and override these parameters in
    /// CreateUserUnitOverrides.
    /// </summary>
    public class ConvertUnitsInfo
    {
        private double m_coordinateScaleFactor;

        /// <summary>
        /// Specifies user unit scale conversion factor from old unit system to new unit system. If this property is not set
        /// it is computed at design file's unit set commit time based on old and new unit definitions.
        /// </summary>
        public double CoordinateScaleFactor
        {
            get { return m_coordinateScaleFactor; }
            // Zero means the value is unset, so the factor is computed at unit commit time
            // instead.
            set { m_coordinateScaleFactor = value; }
        }
    }
}

namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Measurement area that sets the measurement area type for conversion to/from formatted value.
    /// </summary>
    public enum UnitSystem
        {
        /// <summary>Undefined unit system measurments.</summary>
        Undefined,

        /// <summary>English unit system measurments.</summary>
        English,

        /// <summary>Metric unit system measurments.</summary>
        Metric,

        /// <summary>United States survey unit system measurments.</summary>
        USSurvey
        }
}

namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Radius format that sets the measurement type and the formatted value for the radius entry.
    /// </summary>
    public enum RadiusEntryFormat
        {
        /// <summary>Compute the radius as an actual distance.</summary>
        Distance,

        /// <summary>Compute the radius using the degree of curvature formula,</summary>
        DegreeOfCurve
        }

}

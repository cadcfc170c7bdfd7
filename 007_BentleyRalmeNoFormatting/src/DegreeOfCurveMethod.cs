namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Degree of curve format that sets the measurement method type (for determining arc length) and the formatted value for the degree of curve entry.
    /// </summary>
    public enum DegreeOfCurveMethod
        {
        /// <summary>Degree of curve measure along an arc basis.</summary>
        Arc,

        /// <summary>Degree of curve measure along a chord basis.</summary>
        Chord
        }

}

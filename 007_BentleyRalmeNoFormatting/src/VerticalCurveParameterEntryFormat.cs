namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Vertical curve parameter format that sets the measurement type and the formatted value for the vertical curve parameter entry.
    /// </summary>
    public enum VerticalCurveParameterEntryFormat
        {
        /// <summary>Use the unformatted radius value.</summary>
        Default,

        /// <summary>Use the radius value to format the VCT (in units of length).</summary>
        Radius,

        /// <summary>Use K value (being the horizontal distance, measured in feet, to achieve a 1% change in the grade of the alignment) to format the VCT.</summary>
        Kvalue,

        /// <summary>Use M value (being the horizontal distance, measured in feet, to achieve a 1 degree change in direction of the alignment) to format the VCT.</summary>
        Mvalue,
        }

}

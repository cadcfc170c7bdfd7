namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Slope format that sets the format for the slope entry.
    /// </summary>
    public enum SlopeEntryFormat
        {
        /// <summary>Slope is expressed as a decimal number.</summary>
        Default,

        /// <summary>Slope is expressed as a decimal number.</summary>
        Decimal,

        /// <summary>Slope is expressed as a percentage (number).</summary>
        Percentage,

        /// <summary>Slope is expressed in perMill (per thousand).</summary>
        PerMille,

        /// <summary>Slope is expressed as a ratio of X:Y.</summary>
        Ratio,

        /// <summary>Slope is expressed as an angle.</summary>
        Angle,

        /// <summary>Slope is expressed as units per unit where Y is always equal to 1.0.</summary>
        UnitPerUnit

        }

}

namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Area format that sets the measurement area unit system and the formatted value for the area entry.
    /// </summary>
    public enum AreaEntryFormat
        {
        /// <summary>Use the unformatted area value.</summary>
        Default,

        /// <summary>Use square feet/square meters to format the area value.</summary>
        SquareMaster,

        /// <summary>Use square inches/square centimeters to format the area value.</summary>
        SquareSubunits,

        /// <summary>Use square yards to format the area value.</summary>
        SquareYards,

        /// <summary>Use acres to format the area value.</summary>
        Acres,

        /// <summary>Use hectares to format the area value.</summary>
        Hectares
        }
}

namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Volume format that sets the measurement volume unit system and the formatted value for the volume entry.
    /// </summary>
    public enum VolumeEntryFormat
        {
        /// <summary>Use the unformatted volume value.</summary>
        Default,

        /// <summary>Use cubic feet/cubic meters to format the volume value.</summary>
        CubicMaster,

        /// <summary>Use cubic inches/cubic centimeters to format the volume value.</summary>
        CubicSubunits
        }
    }

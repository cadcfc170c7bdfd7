namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Distance format that sets the distance unit system and the formatted value for the distance entry.
    /// </summary>
    public enum DistanceEntryFormat
        {
        /// <summary>Use the unformatted distance value.</summary>
        Default,

        /// <summary>Use inches/feet to format the distance value.</summary>
        SubUnit,

        /// <summary>Use feet/meters to format the distance value.</summary>
        MasterUnit,

        /// <summary>Use meters to format the distance value.</summary>
        Coordinate,

        /// <summary>Use station values to format the distance value.</summary>
        Stationing,

        /// <summary>Used to format some civil T-value.</summary>
        Elevation
        }
    }

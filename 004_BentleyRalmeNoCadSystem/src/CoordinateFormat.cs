namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Coordintate format specification. Should match corresponding
    /// Format enums in NUI.
    /// </summary>
    public enum CoordinateFormat
        {
        /// <summary>
        /// Values are implicit, from XY = 0 through SouthingWesting = 5. Reordering changes the
        /// numbers.
        /// </summary>
        XY,
        YX,
        EastingNorthing,
        NorthingEasting,
        WestingSouthing,
        SouthingWesting,
        };

    }

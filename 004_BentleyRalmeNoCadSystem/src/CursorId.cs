namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Cursor id that can be used with ViewInputOptions.SetCursor.
    /// </summary>
    public enum CursorId
        {
        CrossHair,
        Arrow,
        Help,

        /// <summary>
        /// The explicit 10 leaves 3 to 9 unused, while CrossHair, Arrow and Help stay at 0 to 2.
        /// </summary>
        NotValid = 10
        };

    }

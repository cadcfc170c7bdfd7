namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Mark shown beside an edit action menu entry.
    /// </summary>
    public enum EditActionMenuMark
        {
        /// <summary>
        /// None is 0, the default. The entries number 0 to 5 in this order.
        /// </summary>
        None,
        ToggleOut,
        ToggleIn,
        RadioOut,
        RadioIn,
        RightArrow
        };
    }

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// The purpose of a manipulator draw.
    /// </summary>
    public enum ManipulatorDrawPurpose
        {
        Unknown = 0,
        Draw = 1,
        Pick = 2,
        Update = 3,
        TestElement = 4,
        Delete = 5,
        Prompt = 6,
        ForSnap = 7
        }

    /// <summary>
    /// The state of a manipulator draw.
    /// </summary>
    public enum ManipulatorDrawState
        {
        /// <summary>
        /// Value 4 is not used; keep ReadOnly at 5 and Passive at 6.
        /// </summary>
        Normal = 0,
        Selected = 1,
        SelectedInPropertyPane = 2,
        OverlapTest = 3,
        ReadOnly = 5,
        Passive = 6,
        /// <summary>
        /// The selected state as the viewport's symbology names it.
        /// </summary>
        Highlighted = Selected,
        /// <summary>
        /// The states a control point folds onto the host's two-state control (Hot for Highlight and Hot).
        /// </summary>
        NoDisplay = 7,
        Highlight = 8,
        Hot = 9,
        Unselected = 10,
        Invalid = 11,
        Inactive = 12,
        /// <summary>
        /// The names the presentation library's manipulators draw under: a plain control, one that cannot be picked, a locked one, a
        /// highlighted one.
        /// </summary>
        None = Normal,
        NotPickable = 13,
        Locked = 14,
        Hilite = Highlight
        }
    }

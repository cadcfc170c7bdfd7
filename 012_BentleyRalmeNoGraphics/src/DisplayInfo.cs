using System;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Flags that tell when graphics are drawn.
    /// </summary>
    [Flags]
    public enum DrawInfo
        {
        /// <summary>
        /// Always (15) covers bits 1, 2, 4 and 8 but not AllowSnapOnXGraphics (16).
        /// InPickAndHighlight (11) is InPick, InHighlight and InFlash, not Normal.
        /// </summary>
        Never = 0,
        InPick = 1,
        InHighlight = 2,
        Normal = 4,
        InFlash = 8,
        AllowSnapOnXGraphics = 16,
        Always = 15,
        InPickAndHighlight = 11
        }

    /// <summary>
    /// The draw state of graphics.
    /// </summary>
    public enum DrawState
        {
        Valid = 0,
        Invalid = 1
        }

    /// <summary>
    /// The hilite state of an object.
    /// </summary>
    public enum ObjectHiliteState
        {
        None = 0,
        Normal = 1,
        Bold = 2,
        Dashed = 3,
        ComponentsNormal = 4,
        ComponentsOnly = 5,
        Background = 6
        }

    /// <summary>
    /// An interface to access display information
    /// </summary>
    public interface IDisplayInfo
        {
        /// <summary>
        /// Gets or sets the draw info for XGraphics.
        /// </summary>
        DrawInfo XGraphicsDrawInfo { get; set; }

        /// <summary>
        /// Gets or sets the draw info for unmanaged graphics.
        /// </summary>
        DrawInfo UnmanagedDrawInfo { get; set; }

        /// <summary>
        /// Gets or sets the draw info for managed graphics.
        /// </summary>
        DrawInfo ManagedDrawInfo { get; set; }

        /// <summary>
        /// Gets or sets the draw state.
        /// </summary>
        DrawState DrawState { get; set; }
        }
    }

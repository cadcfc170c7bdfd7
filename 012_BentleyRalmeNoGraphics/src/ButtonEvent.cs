using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// The source of a button event coordinate.
    /// </summary>
    public enum CoordSource
        {
        /// <summary>
        /// The prefixed names match those of the native SDK, so they are kept as they stand.
        /// </summary>
        FROM_User = 0,
        FROM_Precision = 1,
        FROM_TentativePoint = 2,
        FROM_ElemSnap = 3
        }

    /// <summary>
    /// An interface to access information about a cursor or button event in a viewport
    /// </summary>
    public interface IButtonEvent
        {
        /// <summary>
        /// Gets the event point.
        /// </summary>
        DPoint3d Point { get; }

        /// <summary>
        /// Gets the real event point.
        /// </summary>
        DPoint3d RealPoint { get; }

        /// <summary>
        /// Gets the cursor point.
        /// </summary>
        DPoint3d CursorPoint { get; }

        /// <summary>
        /// Gets the screen point.
        /// </summary>
        System.Drawing.Point ScreenPoint { get; }

        /// <summary>
        /// Gets the viewport of the event.
        /// </summary>
        IViewport Viewport { get; }

        /// <summary>
        /// Gets the viewport of the cursor.
        /// </summary>
        IViewport CursorViewport { get; }

        /// <summary>
        /// Gets whether the control key is pressed.
        /// </summary>
        bool IsControlKey { get; }

        /// <summary>
        /// Gets whether the shift key is pressed.
        /// </summary>
        bool IsShiftKey { get; }

        /// <summary>
        /// Gets whether the alt key is pressed.
        /// </summary>
        bool IsAltKey { get; }

        /// <summary>
        /// Gets the source of the coordinate.
        /// </summary>
        CoordSource CoordSource { get; }

        /// <summary>
        /// Gets the button source.
        /// </summary>
        int ButtonSource { get; }

        /// <summary>
        /// Gets the key modifiers.
        /// </summary>
        uint KeyModifiers { get; }
        }
    }

#pragma warning disable CA1028, SA1629 // Documentation should use same words as native SDK

using System;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Geometry pick modes.
    /// </summary>
    [Flags]
    public enum GeomPickModes
        {
        Undefined = 0,
        Stroke = 1,
        Cached = 1 << 1,
        /// <summary>
        /// Both is the union of the two bits, so testing for Stroke with a bit mask also matches
        /// Both.
        /// </summary>
        Both = Stroke | Cached
        }
    /// <summary>
    /// Used to mark element types.
    /// </summary>
    [Flags]
    public enum ElementTypes
        {
        /// <summary>
        /// There is no zero member, so default(ElementTypes) names no element type.
        /// </summary>
        Line = 1,
        LineString = 1 << 1,
        CircularArc = 1 << 2
        }
    }

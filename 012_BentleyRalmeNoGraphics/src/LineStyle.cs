#pragma warning disable CA1028, CA1720, SA1629 // Documentation should use same words as native SDK
#nullable disable

using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Enumeration for complex graphic type.
    /// </summary>
    public enum ComplexType
        {
        /// <summary>
        /// Explicit values keep these enums stable where they cross into native code; do not
        /// renumber them.
        /// </summary>
        Line = 0,
        Arc = 1,
        Spiral = 2,
        Other = 3
        }
    /// <summary>
    /// Enumeration for gradient fill mode.
    /// </summary>
    public enum GradientMode
        {
        /// <summary>
        /// Numbering starts at 1, so default(GradientMode) is 0 and is not a named mode.
        /// </summary>
        Linear = 1,
        Curved = 2,
        Cylindrical = 3,
        Spherical = 4,
        Hemispherical = 5
        }
    }

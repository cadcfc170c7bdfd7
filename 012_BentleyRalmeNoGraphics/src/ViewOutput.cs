#pragma warning disable CA1028, CA1720, SA1629 // Documentation should use same words as native SDK
#nullable disable

using System;
using System.Drawing;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// An enumeration of render modes
    /// </summary>
    public enum RenderModeType
        {
        /// <summary>
        /// The stored value is read by ViewPortFlags.RenderMode; keep the numbers as they are.
        /// </summary>
        WireFrame =0,

        CrossSection = 1,

        WireMesh = 2,

        HiddenLine = 3,

        FilledHiddenLine = 4,

        ConstantShade = 5,

        SmoothShade = 6,

        PhongShade = 7
        }

    /// <summary>
    /// An interface with high-level view output methods.
    /// </summary>
    public interface IViewOutput
        {
        /// <summary>
        /// Enables/Disables ZTest on the current viewport
        /// </summary>
        /// <param name="yesNo">Whether to turn test ON.</param>
        void EnableZTesting(bool yesNo);

        /// <summary>
        /// Returns the QVIEW handle (Hosting Only)
        /// </summary>
        /// <returns>The native handle.</returns>
        nint GetQvView();

        /// <summary>
        /// Gets the DPI of the output
        /// </summary>
        System.Drawing.Size DPI { get; }
        }
    }

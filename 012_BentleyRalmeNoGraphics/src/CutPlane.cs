using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Clip mask values.
    /// </summary>
    public enum ClipMask
        {
        /// <summary>
        /// The values are single bits. XAndY (15) is the four X and Y bits, and All (63) adds ZLow
        /// and ZHigh.
        /// </summary>
        None = 0,
        XLow = 1,
        XHigh = 2,
        YLow = 4,
        YHigh = 8,
        ZLow = 16,
        ZHigh = 32,
        XAndY = 15,
        All = 63
        }

    /// <summary>
    /// An interface to access a cut plane
    /// </summary>
    public interface ICutPlane
        {
        /// <summary>
        /// Gets the clip range of the cut plane.
        /// </summary>
        /// <param name="clipMask">The clip mask.</param>
        /// <param name="range">The clip range.</param>
        /// <param name="matrix">The clip matrix.</param>
        void GetClipRange(out ClipMask clipMask, out DRange2d range, out DMatrix3d matrix);

        /// <summary>
        /// Gets the plane.
        /// </summary>
        /// <param name="plane">The plane.</param>
        /// <param name="inLocalCoordinates">Whether the plane is in local coordinates.</param>
        /// <returns>The plane.</returns>
        DPlane3d GetPlane(ref DPlane3d plane, bool inLocalCoordinates = true);

        /// <summary>
        /// Gets whether the cut plane is forward facing.
        /// </summary>
        bool IsForwardFacing { get; }

        /// <summary>
        /// Gets the index of the cut plane.
        /// </summary>
        int Index { get; }
        }
    }

namespace Bentley.Services.Core.Geometry
{
    /// <summary>
    /// Interface to query a 3 dimensional data object for boundary information.
    /// </summary>
    public interface IBoundable3D
    {
        /// <summary>
        /// Axis-aligned limits of the object, including height.
        /// </summary>
        double MinX { get; }
        double MaxX { get; }
        double MinY { get; }
        double MaxY { get; }
        double MinZ { get; }
        double MaxZ { get; }
    }
}

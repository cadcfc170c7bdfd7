namespace Bentley.Services.Core.Geometry
{
    /// <summary>
    /// Interface to query a 2-dimensional vector for boundaries
    /// </summary>
    public interface IBoundable2D
    {
        /// <summary>
        /// Axis-aligned limits of the object in plan.
        /// </summary>
        double MinX { get; }
        double MaxX { get; }
        double MinY { get; }
        double MaxY { get; }
    }
}

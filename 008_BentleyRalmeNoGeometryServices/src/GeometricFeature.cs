using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Base class for a feature
    /// </summary>
    public abstract class GeometricFeature
    {
        /// <summary>
        /// Gets the name of the feature
        /// </summary>
        public abstract string Name { get; }
    }
}

using System.Collections.Generic;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Gives access to the geometry models of a repository connection
    /// </summary>
    public abstract class GeometryHandler
    {
        /// <summary>
        /// Gets the tracking ID of the imported geometry feature
        /// </summary>
        /// <returns>The tracking ID</returns>
        public abstract string GetImportGeometryFeatureTrackingID();

        /// <summary>
        /// Gets all geometry models available through this handler
        /// </summary>
        /// <returns>The list of geometry models</returns>
        public abstract IList<GeometryModel> GetGeometryModels();

        /// <summary>
        /// Gets a geometry model by name
        /// </summary>
        /// <param name="name">The name of the model</param>
        /// <returns>The geometry model</returns>
        public abstract GeometryModel GetModel(string name);
    }
}

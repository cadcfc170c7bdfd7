using Bentley.Collections;
using Bentley.RalmeNo.Geometry.Services;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Provider that is the main connection point for data sources
    /// </summary>
    /// <remarks>
    /// Whenever a new data source is required it needs to provide a provider that inherits from <see cref="GeometryHandlerProvider"/>.
    /// </remarks>
    public abstract class GeometryHandlerProvider : ECProvider<GeometryRepositoryConnectionServicePolicy>
    {
        /// <summary>
        /// Provides the geometry handler that gives access to the geometry models
        /// </summary>
        /// <param name="connection">The input connection</param>
        /// <param name="extendedParamters">The collection of extended parameters</param>
        /// <returns>The geometry handler or Null when it is not supported</returns>
        public abstract GeometryHandler GetGeometryHandler(GeometryRepositoryConnection connection, IExtendedParameters extendedParamters);
    }
}

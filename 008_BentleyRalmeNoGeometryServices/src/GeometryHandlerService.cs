using System.Collections.Generic;
using Bentley.Collections;
using Bentley.ECSystem;
using Bentley.ECSystem.ServiceModel;
using Bentley.ECSystem.Extensibility;
using System.ServiceModel;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Base class for the Geometry Handler Service
    /// </summary>
    public abstract class GeometryHandlerService : ECGeometryService<GeometryRepositoryConnectionServicePolicy, GeometryHandlerProvider>
    {
        /// <summary>
        /// Get a geometry handler
        /// </summary>
        /// <param name="connection">The input connection</param>
        /// <param name="extendedParamters">Extended parameters.</param>
        /// <returns>A geometry handler object or Null (if not supported)</returns>
        public abstract GeometryHandler GetGeometryHandler(GeometryRepositoryConnection connection, IExtendedParameters extendedParamters);

        /// <summary>
        /// Initializes a new instance of the <see cref="GeometryHandlerService"/> class.
        /// </summary>
        protected GeometryHandlerService()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GeometryHandlerService"/> class.
        /// </summary>
        /// <param name="providers">The list of available providers.</param>
        protected GeometryHandlerService(IList<GeometryHandlerProvider> providers) : base(providers)
        {
        }
    }
}

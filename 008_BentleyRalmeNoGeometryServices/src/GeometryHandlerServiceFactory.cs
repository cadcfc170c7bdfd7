using System;
using System.Collections.Generic;
using Bentley.ECSystem;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Access point to get GeometryHandlerServices
    /// </summary>
    public class GeometryHandlerServiceFactory : ECGeometryServiceFactory<GeometryHandlerService, GeometryRepositoryConnectionServicePolicy, GeometryHandlerProvider>
    {
        /// <summary>
        /// Registers the default implementation of our service
        /// </summary>
        static GeometryHandlerServiceFactory()
        {
            // This runs before any static member of this class is used. The in-process service is
            // therefore registered, and made lead if none is configured, before GetService
            // resolves the lead.
            RegisterServiceImplementation(typeof(GeometryHandlerServiceInProcess), true);
        }

        /// <summary>
        /// Static class.  Don't allow to make instances.
        /// </summary>
        private GeometryHandlerServiceFactory()
        {
        }

        /// <summary>
        /// Gets an private service object that just uses the providers that were specified in the parameter
        /// </summary>
        /// <param name="providers">The list of providers to use. Can not be null</param>
        /// <returns>The geometry handler service</returns>
        public static GeometryHandlerService GetPrivateService(IList<GeometryHandlerProvider> providers)
        {
            if (providers == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("providers"));
            }

            // A new instance is returned on every call; it is neither cached nor made the lead. An
            // empty list is accepted.
            return new GeometryHandlerServiceInProcess(providers);
        }

        /// <summary>
        /// Gets the Geometry Handler service lead
        /// </summary>
        public static new GeometryHandlerService GetService()
        {
            // This hides the protected base method, so callers go through this class and the
            // static constructor above runs first.
            return ECGeometryServiceFactory<GeometryHandlerService, GeometryRepositoryConnectionServicePolicy, GeometryHandlerProvider>.GetService();
        }
    }
}

using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    ///    This class is used to create new instances of services for managing
    ///    geometries. For example, a typical code flow is to access the
    ///    GeometryRepositoryConnectionServiceFactory and request the service for a known
    ///    type of geometry (also known as a GeometryConnectionService), then accessing
    ///    the service to open a connection to a geometry
    /// </summary>
    public class GeometryRepositoryConnectionServiceFactory : ECGeometryServiceFactory<GeometryRepositoryConnectionService, GeometryRepositoryConnectionServicePolicy, GeometryRepositoryConnectionProvider>
    {
        /// <summary>
        /// The static constructor runs before any static member of this type is used, so the
        /// in-process implementation is registered before GetService can ask for the shared
        /// service.
        /// </summary>
        static GeometryRepositoryConnectionServiceFactory()
        {
            RegisterServiceImplementation(typeof(GeometryRepositoryConnectionServiceInProcess), true);
        }


        /// <summary>
        ///    Don't allow instantiation.
        /// </summary>
        /// <remarks>
        ///    We can't make it a static class however because there
        ///    is generics inheritance.
        /// </remarks>
        private GeometryRepositoryConnectionServiceFactory()
        {
        }


        /// <summary>
        /// Creates and returns a 'private' instance of the GeometryRepositoryConnectionService (i.e. one that does not need to be connected to a WCF service).
        /// </summary>
        /// <param name="providers">The instances of geometry data providers to use.</param>
        public static GeometryRepositoryConnectionService GetPrivateService(IList<GeometryRepositoryConnectionProvider> providers)
        {
            // A null list is rejected here, and the base constructor rejects it again, so both the
            // factory and direct construction behave the same way.
            if (providers == null) throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("providers"));

            // Every call builds a new instance that holds only the given providers; the shared
            // service from GetService is not used or changed.
            return new GeometryRepositoryConnectionServiceInProcess(providers);
        }


        /// <summary>
        ///    Get the current GeometryRepositoryConnectionService
        /// </summary>
        /// <returns>
        ///    The current GeometryRepositoryConnectionService.
        /// </returns>
        /// <exception cref="Bentley.Exceptions.ExceptionBase">
        ///    If the shared implementation of the service cannot be created.
        /// </exception>
        public static GeometryRepositoryConnectionService GetService()
        {
            // Calls the generic base explicitly, because this class declares its own static
            // GetService with the same signature.
            return ECGeometryServiceFactory<GeometryRepositoryConnectionService, GeometryRepositoryConnectionServicePolicy, GeometryRepositoryConnectionProvider>.GetService();
        }
    }
}

using System;
using System.Collections.Generic;
using Bentley.Collections;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.ServiceModel;
using Bentley.Exceptions;
using System.ServiceModel;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Base class for the geometry repository connection services.
    /// </summary>
    public abstract class GeometryRepositoryConnectionService : ECGeometryService<GeometryRepositoryConnectionServicePolicy, GeometryRepositoryConnectionProvider>
    {
        /// <summary>
        /// Default construtor
        /// </summary>
        public GeometryRepositoryConnectionService()
        { }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="providers">List of providers to use for this service</param>
        public GeometryRepositoryConnectionService(IList<GeometryRepositoryConnectionProvider> providers) : base(providers)
        { }

        /// <summary>
        /// Opens a GeometryRepositoryConnection in the repository provider's default UOR unit of measurement.
        /// </summary>
        /// <remarks>
        /// Use the API to query the caller when more information is needed - do not prompt user - the plugin may be run in background or with no UI.
        /// </remarks>
        /// <param name="location">The connection information, including any credentials needed for the connection.</param>
        /// <param name="extendedParameters">May support an R2DParameter specifying the unit of measurement in which the query results are to be expressed</param>
        /// <returns>Returns a GeometryRepositoryConnection object to the repository specified in the connectionInformation</returns>
        /// <exception cref="BadConnectionInformationException">If connection is unable to be bound to a valid connection</exception>
        /// <exception cref="ProviderNotFoundException">Thrown if specified provider does not exist.</exception>
        public abstract GeometryRepositoryConnection Open(string location, IExtendedParameters extendedParameters);

        /// <summary>
        /// Opens a GeometryRepositoryConnection in the repository provider's default UOR unit of measurement.
        /// </summary>
        /// <param name="geometry">the geometry data source identifier.</param>
        /// <param name="extendedParameters">May support an R2DParameter specifying the unit of measurement in which the query results are to be expressed</param>
        /// <returns>Returns a GeometryRepositoryConnection object to the repository specified in the connectionInformation</returns>
        /// <exception cref="BadConnectionInformationException">If connection is unable to be bound to a valid connection</exception>
        /// <exception cref="ProviderNotFoundException">Thrown if specified provider does not exist.</exception>
        public abstract GeometryRepositoryConnection Open(GeometryRepositoryIdentifier geometry, IExtendedParameters extendedParameters);

        /// <summary>
        /// Closes the connection
        /// </summary>
        /// <param name="connection">The GeometryRepositoryConnection returned by an Open</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        public abstract void Close(GeometryRepositoryConnection connection, IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a GeometryRepositoryIdentifier that is used to generically identify an geometry data source within the context of a provider
        /// </summary>
        /// <param name="pluginID">The geometry plugin identifier.</param>
        /// <param name="location">The connection information, including any credentials needed for the connection.</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>Returns a GeometryRepositoryIdentifier that identifies this geometry data source</returns>
        /// <exception cref="ProviderNotFoundException">Thrown if specified provider does not exist.</exception>
        public abstract GeometryRepositoryIdentifier GetIdentifier(string pluginID, string location, IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a generic unique identifier of all geometry data sources that the provider knows about via known geometry repositories.
        /// </summary>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>ICollection of GeometryRepositoryIdentifier</returns>
        public abstract ICollection<GeometryRepositoryIdentifier> GetKnownGeometryRepositories(IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a generic unique identifier of all geometry data sources that the provider knows about via known geometry repositories.
        /// </summary>
        /// <param name="pluginID">The geometry plugin identifier.</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>ICollection of GeometryRepositoryIdentifier</returns>
        /// <exception cref="ProviderNotFoundException">Thrown if specified provider does not exist.</exception>
        public abstract ICollection<GeometryRepositoryIdentifier> GetKnownGeometryRepositories(string pluginID, IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a collection of all open connections
        /// </summary>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>ICollection of objects of type GeometryRepositoryConnection</returns>
        public abstract ICollection<GeometryRepositoryConnection> GetOpenConnections(IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a collection of all open connections
        /// </summary>
        /// <param name="pluginID">Gets all the open connections for the plugin specified.</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>ICollection of objects of type GeometryRepositoryConnection</returns>
        /// <exception cref="ProviderNotFoundException">Thrown if specified provider does not exist.</exception>
        public abstract ICollection<GeometryRepositoryConnection> GetOpenConnections(string pluginID, IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a collection of all open connections to the specified source
        /// </summary>
        /// <param name="geometry">The geometry data source identifier.</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>ICollection of objects of type GeometryRepositoryConnection</returns>
        public abstract ICollection<GeometryRepositoryConnection> GetOpenConnections(GeometryRepositoryIdentifier geometry, IExtendedParameters extendedParameters);

        /// <summary>
        /// Opens a GeometryRepositoryConnection with the specified unit of measurement.
        /// </summary>
        /// <remarks>
        /// Use the API to query the caller when more information is needed - do not prompt user - the plugin may be run in background or with no UI.
        /// </remarks>
        /// <param name="pluginID">The geometry plugin identifier.</param>
        /// <param name="location">Location of the connection.  Usually a file path.</param>
        /// <param name="extendedParameters">Extended parameters. None are supported by this method.</param>
        /// <returns>The connection</returns>
        /// <exception cref="BadConnectionInformationException">If connection is unable to be bound to a valid connection</exception>
        /// <exception cref="ProviderNotFoundException">Thrown if specified provider does not exist.</exception>
        public abstract GeometryRepositoryConnection Open(String pluginID, String location, IExtendedParameters extendedParameters);

        /// <summary>
        /// Opens a GeometryRepositoryConnection with the specified unit of measurement.
        /// </summary>
        /// <remarks>
        /// Use the API to query the caller when more information is needed - do not prompt user - the plugin may be run in background or with no UI.
        /// </remarks>
        /// <param name="pluginID">The geometry plugin identifier.</param>
        /// <param name="location">Location of the connection.  Usually a file path.</param>
        /// <param name="connectionInfo">Additional ConnectionInformationObject that accompanies some repositories.</param>
        /// <param name="extendedParameters">Extended parameters. None are supported by this method.</param>
        /// <returns>The connection</returns>
        /// <exception cref="BadConnectionInformationException">If connection is unable to be bound to a valid connection</exception>
        /// <exception cref="ProviderNotFoundException">Thrown if specified provider does not exist.</exception>
        public abstract GeometryRepositoryConnection Open(String pluginID, String location, ConnectionInfo connectionInfo, IExtendedParameters extendedParameters);
    }
}

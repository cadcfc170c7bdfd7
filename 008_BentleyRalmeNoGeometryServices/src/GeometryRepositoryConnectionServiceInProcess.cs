using System;
using System.Collections.Generic;
using System.Linq;

using System.ServiceModel.Description;

using Bentley.Collections;
using Bentley.ECSystem.ServiceModel;
using Bentley.ECSystem.StorageService.Common;
using System.ServiceModel;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    ///    This class implements the GeometryRepositoryConnectionService without going through a
    ///    WCF communication layer
    /// </summary>
    [ErrorHandlerBehavior]
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    internal class GeometryRepositoryConnectionServiceInProcess : GeometryRepositoryConnectionService
    {
        #region Constructor


        /// <summary>
        ///    Constructs an instance of the GeometryRepositoryConnectionServiceInProcess
        /// </summary>
        public GeometryRepositoryConnectionServiceInProcess()
        {
        }

        /// <summary>
        /// Constructor an instance of the GeometryRepositoryConnectionServiceInProcess
        /// </summary>
        /// <param name="providers">The GeometryRepositoryConnectionProvider instances that this GeometryRepositoryConnectionService will host.</param>
        public GeometryRepositoryConnectionServiceInProcess(IList<GeometryRepositoryConnectionProvider> providers)
            : base(providers)
        {
        }

        #endregion

        #region Public


        /// <summary>
        ///    Releases the given connection. If no other connection remains open for
        ///    the given geometry then the geometries that are open as result of this
        ///    particular connection are closed as well.
        /// </summary>
        /// <param name="connection">GeometryRepositoryConnection to close</param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// If <paramref name="connection"/> is <c>null</c>
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// If an error occurred while the operation was executed
        /// </exception>
        public override void Close(
            GeometryRepositoryConnection connection,
            IExtendedParameters extendedParameters)
        {
            if (connection == null)
            {
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("connection"));
            }

            // The provider is chosen by the plugin ID stored in the connection's identifier, so a
            // connection can only be closed by the provider registered for that plugin.
            GeometryRepositoryConnectionProvider provider = GetProviderInstance(
                connection.GeometryRepositoryIdentifier.PluginID);
            // An unregistered plugin throws rather than returning silently, so closing a
            // connection never quietly does nothing.
            if (provider == null)
            {
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new Bentley.ECSystem.ProviderNotFoundException(
                    connection.GeometryRepositoryIdentifier.PluginID));
            }

            provider.Close(connection, extendedParameters);
        }

        /// <summary>
        ///    Gets an identifier for the specified geometry.
        /// </summary>
        /// <param name="pluginID">The ID of the ECPlugin whose provider is used to create the GeometryRepositoryIdentifier.</param>
        /// <param name="location">The file or network location.</param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <returns>
        ///    GeometryRepositoryIdentifier that represents the desired Geometry, or null if
        ///    no geometry could be found at the specified location.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        ///    If <paramref name="location"/> is <c>null</c 
        ///    ></exception>
        /// <exception cref="ArgumentException">
        ///    If <paramref name="location"/> is empty
        /// </exception>
        public override GeometryRepositoryIdentifier GetIdentifier(string pluginID, string location, IExtendedParameters extendedParameters)
        {
            // Only null is rejected here; an empty location is passed on to the providers
            // unchanged.
            if (location == null) throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("location"));

            //  Query all active ECPlugins
            if (pluginID == null)
            {
                // With no plugin ID, the providers that pass the filter are asked in turn, and the
                // first non-null identifier wins, so the enumeration order of the map decides
                // between providers that both recognise a location.
                foreach (string activePluginID in FilterProviderCollection(extendedParameters))
                {
                    // The IDs come from the provider map's own keys, so the lookup here always
                    // finds a provider.
                    GeometryRepositoryIdentifier identifier = GetProviderInstance(activePluginID).GetIdentifier(location, extendedParameters);
                    if (identifier != null)
                    {
                        return identifier;
                    }
                }

                // A null result means that no filtered provider recognised the location; with an
                // empty filter result this is returned without asking anyone.
                return null;
            }

            //  Query a specific ECPlugin
            if (GetProviderInstance(pluginID) == null)
            {
                // A named plugin that is not registered throws, unlike the null-ID path, which
                // returns null.
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new Bentley.ECSystem.ProviderNotFoundException(
                     pluginID));
            }

            return GetProviderInstance(pluginID).GetIdentifier(location, extendedParameters);
        }

        /// <summary>
        ///     Obtains a list of GeometryRepositoryIdentifier that can be opened in a call to
        ///    GeometryRepositoryConnectionService.Open
        /// </summary>
        /// <returns>
        ///    Zero or more GeometryRepositoryIdentifier.
        /// </returns>
        /// <remarks>
        ///    The geometries in the list may already be open by someone else on likely
        ///    is the case that this list includes them. Since GetKnownGeometryRepositories can
        ///    be a lengthly operation on the application performance all possible
        ///    writeable geometries are not kept in memory at all time since the tasks
        ///    of the application is to always do the exact opposite, i.e. to limit the
        ///    number of geometries in a project to maintain good performance. The
        ///    the list is therefore generated each time the Geometry makes a call
        ///    into the framework and GeometryRepositoryConnectionService
        /// </remarks>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <exception cref="InvalidOperationException">
        ///    If an error occurred while the operation was executed
        /// </exception>
        public override ICollection<GeometryRepositoryIdentifier> GetKnownGeometryRepositories(
            IExtendedParameters extendedParameters)
        {
            // Gather together all the results
            List<GeometryRepositoryIdentifier> identifiers = new List<GeometryRepositoryIdentifier>();
            // Results from every filtered provider are concatenated in map order; duplicates
            // across providers are kept.
            foreach (string activePluginID in FilterProviderCollection(extendedParameters))
            {
                ICollection<GeometryRepositoryIdentifier> partialIdentifiers = GetProviderInstance(activePluginID)
                    .GetKnownGeometryRepositories(extendedParameters);
                // A provider may return null, which counts as contributing nothing.
                if (partialIdentifiers != null)
                {
                    identifiers.AddRange(partialIdentifiers);
                }
            }

            return identifiers;
        }


        /// <summary>
        ///    Obtains a list of known geometries that can be opened in a call to
        ///    GeometryRepositoryConnectionService.Open.
        /// </summary>
        /// <param name="pluginID">The plugin to retrieve the list of geometries that can be opened.</param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <remarks>
        ///    The geometries in the list may already be open by someone else on likely
        ///    is the case that this list includes them. Since GetKnownGeometryRepositories can
        ///    be a lengthly operation on the application performance all possible
        ///    writeable geometries are not kept in memory at all time since the tasks
        ///    of the application is to always do the exact opposite, i.e. to limit the
        ///    number of geometries in a project to maintain good performance. The
        ///    the list is therefore generated each time the Geometry makes a call
        ///    into the framework and GeometryRepositoryConnectionService
        /// </remarks>
        /// <returns>
        ///    Zero or more GeometryRepositoryIdentifier.
        /// </returns>
        /// <exception cref="InvalidOperationException">
        ///    If an error occurred while the operation was executed
        /// </exception>
        public override ICollection<GeometryRepositoryIdentifier> GetKnownGeometryRepositories(
            string pluginID,
            IExtendedParameters extendedParameters)
        {
            // GetProviderInstance throws on a null pluginID, so a null ID gives
            // ArgumentNullException before the not-found check.
            GeometryRepositoryConnectionProvider provider = GetProviderInstance(pluginID);
            if (provider == null)
            {
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new Bentley.ECSystem.ProviderNotFoundException(
                    pluginID));
            }

            ICollection<GeometryRepositoryIdentifier> identifiers = provider.GetKnownGeometryRepositories(extendedParameters);
            // Null from the provider becomes an empty list, so callers never receive null from
            // this overload.
            if (identifiers == null)
                return new List<GeometryRepositoryIdentifier>();
            return identifiers;
        }


        /// <summary>
        /// Returns the open connections.
        /// </summary>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <returns>
        /// Open connections
        /// </returns>
        public override ICollection<GeometryRepositoryConnection> GetOpenConnections(IExtendedParameters extendedParameters)
        {
            // Gather together all the results
            List<GeometryRepositoryConnection> connections = new List<GeometryRepositoryConnection>();
            // Same gathering pattern as GetKnownGeometryRepositories: filtered providers, null
            // results skipped, duplicates kept.
            foreach (string activePluginID in FilterProviderCollection(extendedParameters))
            {
                ICollection<GeometryRepositoryConnection> partialConnections =
                    GetProviderInstance(activePluginID).GetOpenConnections(extendedParameters);
                if (partialConnections != null)
                {
                    connections.AddRange(partialConnections);
                }
            }

            return connections;
        }

        /// <summary>
        /// Gets open connections to the given geometry.
        /// </summary>
        /// <param name="geometry">
        /// Queried geometry
        /// </param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// If <paramref name="geometry"/> is <c>null</c>
        /// </exception>
        /// <exception cref="ArgumentException">
        /// If <see cref="GeometryRepositoryIdentifier.PluginID">geometry.PluginID</see> is empty
        /// </exception>
        public override ICollection<GeometryRepositoryConnection> GetOpenConnections(
            GeometryRepositoryIdentifier geometry,
            IExtendedParameters extendedParameters)
        {
            if (geometry == null)
            {
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("geometry"));
            }

            // A null PluginID on the identifier throws ArgumentNullException from
            // GetProviderInstance, not ProviderNotFoundException.
            GeometryRepositoryConnectionProvider provider = GetProviderInstance(geometry.PluginID);
            if (provider == null)
            {
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new Bentley.ECSystem.ProviderNotFoundException(geometry.PluginID));
            }

            ICollection<GeometryRepositoryConnection> connections = provider.GetOpenConnections(geometry, extendedParameters);
            // Normalised to an empty list so that callers can enumerate the result without a null
            // check.
            if (connections == null)
                return new List<GeometryRepositoryConnection>();
            return connections;
        }


        /// <summary>
        /// Gets open connections to the given geometry.
        /// </summary>
        /// <param name="pluginID">The plugin to retrieve the open connections from.</param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// If <paramref name="pluginID"/> is <c>null</c>
        /// </exception>
        /// <exception cref="ArgumentException">
        /// If <paramref name="pluginID"/> is empty
        /// </exception>
        public override ICollection<GeometryRepositoryConnection> GetOpenConnections(
            string pluginID,
            IExtendedParameters extendedParameters)
        {
            GeometryRepositoryConnectionProvider provider = GetProviderInstance(pluginID);
            if (provider == null)
            {
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new Bentley.ECSystem.ProviderNotFoundException(pluginID));
            }

            // This asks the provider for all of its open connections, not only those to one
            // geometry.
            ICollection<GeometryRepositoryConnection> connections = provider.GetOpenConnections(extendedParameters);
            if (connections == null)
                return new List<GeometryRepositoryConnection>();
            return connections;
        }

        /// <summary>
        ///    Opens a connection to the given geometry. This call may also cause the
        ///    application to display a progress bar to show what the program is doing while
        ///    the GeometryRepositoryConnectionService is establishing the connection (e.g. downloading
        ///    a geometry from a remote server).
        /// </summary>
        /// <param name="geometry">Identifier that represents the geometry to open.</param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <returns>A valid GeometryRepositoryConnection to the geometry.</returns>
        /// <exception cref="ArgumentNullException">
        ///    If <paramref name="geometry"/> is null
        /// </exception>
        /// <exception cref="FailedToOpenException">
        ///    If something went wrong and the geometry cannot be opened, an exception will be
        ///    thrown that has detailed information about the failure.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        ///    If an error occurred while the operation was executed
        /// </exception>
        public override GeometryRepositoryConnection Open(
            GeometryRepositoryIdentifier geometry,
            IExtendedParameters extendedParameters)
        {
            if (geometry == null)
            {
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("geometry"));
            }
            // Checked here so that the error names geometry.PluginID rather than the pluginID
            // parameter that GetProviderInstance would report.
            if (geometry.PluginID == null)
            {
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException(
                    "geometry.PluginID"));
            }

            // Location is passed on as it is; a null Location fails in the four-argument overload.
            return Open(geometry.PluginID, geometry.Location, extendedParameters);
        }

        /// <summary>
        /// Opens the given file with the first provider (in the order the extended parameters' filter gives) whose
        /// plug-in lists the file's extension; null when none does.
        /// </summary>
        /// <param name="location">The file or network location.</param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        public override GeometryRepositoryConnection Open(string location, IExtendedParameters extendedParameters)
        {
            if (location == null)
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("location"));

            string extension = System.IO.Path.GetExtension(location);
            foreach (string pluginID in FilterProviderCollection(extendedParameters))
            {
                GeometryRepositoryConnectionProvider provider = GetProviderInstance(pluginID);
                IDictionary<string, string> extensions = provider == null ? null : provider.GeometryIdentifier.ExtensionInfo;
                if (extensions == null)
                    continue;
                foreach (string known in extensions.Keys)
                {
                    if (string.Equals(known.TrimStart('*'), extension, StringComparison.OrdinalIgnoreCase))
                        return Open(pluginID, location, extendedParameters);
                }
            }
            return null;
        }

        /// <summary>
        /// Opens the given file with the specified plugin.
        /// </summary>
        /// <param name="pluginID">The ID of the ECPlugin whose provider we should use to open the file.</param>
        /// <param name="location">The file or network location.</param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        public override GeometryRepositoryConnection Open(string pluginID, string location, IExtendedParameters extendedParameters)
        {
            // Default options supply the connection info when the caller gives none.
            GeometryConnectionOptions geometryConnectionOptions = new GeometryConnectionOptions();

            return Open(pluginID, location, geometryConnectionOptions.ConnectionInfoObject,
                extendedParameters);
        }

        /// <summary>
        /// Opens the given file with the specified plugin.
        /// </summary>
        /// <param name="pluginID">The ID of the ECPlugin whose provider we should use to open the file.</param>
        /// <param name="location">The file or network location.</param>
        /// <param name="info">Additional information required to connect to the repository</param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        public override GeometryRepositoryConnection Open(string pluginID, string location, Bentley.ECSystem.Repository.ConnectionInfo info, IExtendedParameters extendedParameters)
        {
            if (location == null)
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("location"));

            // As in the other methods, an unregistered plugin throws rather than returning null.
            GeometryRepositoryConnectionProvider provider = GetProviderInstance(pluginID);
            if (provider == null)
                throw Bentley.Exceptions.ThrowingPolicy.Apply(new Bentley.ECSystem.ProviderNotFoundException(
                    pluginID));

            GeometryRepositoryConnection connection = null;
            try
            {
                // Both catch blocks rethrow with "throw;", which keeps the original stack trace,
                // so the exception type and trace the caller sees are the provider's own.
                connection = provider.Open(location, info, extendedParameters);
            }
            catch (Bentley.ECSystem.Repository.FailedToOpenException e)
            {
                String message = e.Message;
                throw;
            }
            catch (System.Exception e)
            {
                String message = e.Message;
                throw;
            }

            return connection;
        }



        #region Policy


        /// <summary>
        ///    Gets the default policy for the
        ///    GeometryRepositoryConnectionServiceInProcess
        /// </summary>
        public override GeometryRepositoryConnectionServicePolicy DefaultPolicy
        {
            get
            {
                // Returns the shared read-only instance built in the policy's static constructor,
                // so it must not be changed.
                return GeometryRepositoryConnectionServicePolicy.DefaultPolicy;
            }
        }


        #endregion


        #endregion

    }

}

using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ResourceManager;
using Bentley.Collections;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECSystem.Repository;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Provider class for managing GeometryRepositoryConnections
    /// </summary>
    public abstract class GeometryRepositoryConnectionProvider : ECProvider<GeometryRepositoryConnectionServicePolicy>
    {
        private GeometryPluginIdentifier m_geometryPluginIdentifier; 

        /// <summary>
        /// Constructor for GeometryRepositoryConnectionProvider.
        /// </summary>
        /// <param name="pluginID">Plugin ID</param>
        /// <param name="displayName">Display name</param>
        /// <param name="versionMajor">Major version</param>
        /// <param name="versionMinor">Minor version</param>
        /// <param name="extensionInfo">The keys are file extensions and values are File Filter Strings.</param>
        /// <param name="stringLocalizer">The object for map ms string to region specific strings.</param>
        protected GeometryRepositoryConnectionProvider(String pluginID, String displayName, int versionMajor, int versionMinor, IDictionary<string, string> extensionInfo, IStringLocalizer stringLocalizer)
        {
            // The identifier is built once here and returned by both GetECPluginIdentifier and
            // GeometryIdentifier. extensionInfo and stringLocalizer are not checked for null, yet
            // GetFileFilter reads both.
            m_geometryPluginIdentifier = new GeometryPluginIdentifier(pluginID, displayName, versionMajor, versionMinor, extensionInfo, stringLocalizer);
        }

        /// <summary>
        /// Opens a GeometryRepositoryConnection in the repository provider's default UOR unit of measurement.
        /// </summary>
        /// <param name="location">The connection information, including any credentials needed for the connection.</param>
        /// <param name="extendedParameters">May support an R2DParameter specifying the unit of measurement in which the query results are to be expressed</param>
        /// <returns>Returns a GeometryRepositoryConnection object to the repository specified in the connectionInformation</returns>
        /// <exception cref="BadConnectionInformationException">If connection is unable to be bound to a valid connection</exception>
        public abstract GeometryRepositoryConnection Open(String location, IExtendedParameters extendedParameters);

        /// <summary>
        /// Opens a GeometryRepositoryConnection already in the specified units of measurement.
        /// </summary>
        /// <param name="location">The connection information, including any credentials needed for the connection.</param>
        /// <param name="connectionInfo">The optional connection information object.</param>
        /// <param name="extendedParameters">May support an R2DParameter specifying the unit of measurement in which the query results are to be expressed</param>
        /// <returns>Returns a GeometryRepositoryConnection object to the repository specified in the connectionInformation</returns>
        /// <exception cref="BadConnectionInformationException">If connection is unable to be bound to a valid connection</exception>
        public abstract GeometryRepositoryConnection Open(String location, ConnectionInfo connectionInfo, IExtendedParameters extendedParameters);

        /// <summary>
        /// Closes the connection
        /// </summary>
        /// <param name="connection">The GeometryRepositoryConnection returned by an Open</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        public abstract void Close(GeometryRepositoryConnection connection, IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a GeometryRepositoryIdentifier that is used to generically identify an geometry within the context of a provider
        /// </summary>
        /// <param name="location">The connection information, including any credentials needed for the connection.</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>Returns a GeometryRepositoryIdentifier that identifies this geometry data source</returns>
        public abstract GeometryRepositoryIdentifier GetIdentifier(string location, IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a generic unique identifier of all geometry data sources that the provider knows about
        /// </summary>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>ICollection of GeometryRepositoryIdentifier</returns>
        public abstract ICollection<GeometryRepositoryIdentifier> GetKnownGeometryRepositories(IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a collection of all open connections
        /// </summary>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>ICollection of objects of type GeometryRepositoryConnection</returns>
        public abstract ICollection<GeometryRepositoryConnection> GetOpenConnections(IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets a collection of all open connections to the specified source
        /// </summary>
        /// <param name="id">The geometry data source identifier.</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>ICollection of objects of type GeometryRepositoryConnection</returns>
        public abstract ICollection<GeometryRepositoryConnection> GetOpenConnections(GeometryRepositoryIdentifier id, IExtendedParameters extendedParameters);

        /// <summary>
        /// Gets the ec plugin identifier
        /// </summary>
        /// <returns>The pluginInfo</returns>
        public sealed override ECPluginIdentifier GetECPluginIdentifier()
        {
            // Sealed, so subclasses cannot report a plugin identifier other than the one built in
            // the constructor.
            return m_geometryPluginIdentifier;            
        }

        /// <summary>
        /// Gets the geometry plugin identifier
        /// </summary>
        public GeometryPluginIdentifier GeometryIdentifier
        {
            get { return m_geometryPluginIdentifier; }
        }

        /// <summary>
        /// Creats a new ECRepository object
        /// </summary>
        /// <param name="propertiesInstance">An IECInstance of a type given by GetCreationProperties</param>
        /// <param name="extendedParameters">Extended Parameters for the creation</param>
        /// <returns>Returns an GeometryRepositoryIdentifier of the newly created ECRepository object.</returns>
        public virtual GeometryRepositoryIdentifier Create(IECInstance propertiesInstance, IExtendedParameters extendedParameters)
        {
            // The base always throws NotSupportedException naming the plugin ID. A provider that
            // supports creation should override this and GetCreationProperties together.
            throw ThrowingPolicy.Apply(new NotSupportedException("Geometry creation is not supported by " + GetECPluginIdentifier().ECPluginID));
        }

        /// <summary>
        /// Gets an ECClasses containing the properties used to create an ECRepository
        /// through the Create method of this provider.
        /// </summary>
        /// <param name="extendedParameters">An IExtendedParameters object</param>
        /// <returns>An ICollection of IECClasses used for the creation properties for the specified ECRepository.</returns>
        public virtual ICollection<IECClass> GetCreationProperties(IExtendedParameters extendedParameters)
        {
            // The default matches Create, so callers get NotSupportedException unless the provider
            // overrides this.
            throw ThrowingPolicy.Apply(new NotSupportedException("Geometry creation is not supported by " + GetECPluginIdentifier().ECPluginID));
        }

        /// <summary>
        /// Used to get a file filter which can be shown when a file location for
        /// the ECRepository will be selected.
        /// Effectively, an string value based on Microsoft Windows.Form.FileFilter
        /// of the form : 
        /// (ext1, description1(ext1)[,extN, descriptionN(extN)])
        /// </summary>
        /// <returns>A filter string</returns>
        public override string GetFileFilter()
        {
            string filter = String.Empty;
            // Entries appear in the dictionary's enumeration order, and an empty dictionary yields
            // an empty string.
            foreach (var entry in GeometryIdentifier.ExtensionInfo)
            {
                string extension = entry.Key;
                string filterStringKey = entry.Value;                

                // Each entry adds a leading comma, so the result starts with one. Example: key
                // ".xyz" whose localized value is "XYZ files" adds ",*.xyz, XYZ files (*.xyz)". No
                // dot is inserted, so a key without one yields "*xyz".
                filter += String.Format(",*{0}, {1} (*{2})", extension, GeometryIdentifier.StringLocalizer.GetLocalizedString(filterStringKey), extension);
            }

            return filter;
        }

        /// <summary>
        /// Class containing support ECRepository attributes.
        /// </summary>
        public class GeometryPluginIdentifier : ECPluginIdentifier
        {
            private IDictionary<string, string> m_extensionInfo;
            private IStringLocalizer m_stringLocalizer;
            
            /// <summary>
            /// Constructor for ECRepositoryPluginIdentifier
            /// </summary>
            /// <param name="pluginID">Plugin ID</param>
            /// <param name="displayName">Display name</param>
            /// <param name="versionMajor">Major version</param>
            /// <param name="versionMinor">Minor version</param>
            /// <param name="extensionInfo">The keys are file extensions and values are File Filter Strings.</param>
            /// <param name="stringLocalizer">The object for map ms string to region specific strings.</param>
            public GeometryPluginIdentifier(string pluginID, string displayName, int versionMajor, int versionMinor, IDictionary<string, string> extensionInfo, IStringLocalizer stringLocalizer)
                : base(pluginID, displayName, versionMajor, versionMinor)
            {
                // The dictionary reference is stored as given, so later changes the caller makes
                // to it show up in GetFileFilter.
                m_extensionInfo = extensionInfo;
                m_stringLocalizer = stringLocalizer;
            }

            /// <summary>
            /// The keys are file extensions and values are File Filter Strings.
            /// </summary>
            public IDictionary<string, string> ExtensionInfo
            {
                get { return m_extensionInfo; }
            }

            /// <summary>
            /// Gets the string localizer object.
            /// </summary>
            public IStringLocalizer StringLocalizer
            {
                get { return m_stringLocalizer; }
            }
        }
    }
}

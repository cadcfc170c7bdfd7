using System.Diagnostics;
using System;
using Bentley.Collections;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Allows the Alignments API consumer to identify a known geometry repository
    /// </summary>
    public class GeometryRepositoryIdentifier : IExtendable
    {
        private OptimizedDictionary<object> m_extendedData;
        private string m_location;
        private string m_pluginID;

        /// <summary>
        /// Constructs a GeometryRepositoryIdentifier from an plugin id and location
        /// </summary>
        /// <param name="pluginID">The plugin id</param>
        /// <param name="location">The geometry location</param>
        public GeometryRepositoryIdentifier(string pluginID, string location)
        {
            // Both values are required but may be empty. They cannot change after construction
            // because neither property has a setter.
            if (pluginID == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("pluginID"));
            }

            if (location == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("location"));
            }

            m_pluginID = pluginID;
            m_location = location;
        }

        /// <summary>
        /// Constructs a geometry repository identifier from an plugin id and location, initializing extendable data
        /// </summary>
        /// <param name="pluginID">The plugin id</param>
        /// <param name="location">The geometry location</param>
        /// <param name="extendedData">Used to initialize extended data</param>
        public GeometryRepositoryIdentifier(string pluginID, string location, OptimizedDictionary<object> extendedData) : this(pluginID, location)
        {
            // extendedData may be null, and the two-argument constructor leaves the field null.
            m_extendedData = extendedData;
        }

        /// <summary>
        /// Gets the plugin id
        /// </summary>
        public string PluginID
        {
            get { return m_pluginID; }
        }

        /// <summary>
        /// Gets the geometry location
        /// </summary>
        public string Location
        {
            get { return m_location; }
        }

        #region IExtendable Members

        IReadAndRemoveNamedValues<object> IExtendable.ExtendedData
        {
            // The interface members are explicit, so extended data is reachable only through an
            // IExtendable reference.
            [DebuggerStepThrough]
            get { return OptimizedDictionary<object>.GetToReadAndRemoveNamedValues(m_extendedData); }
        }

        IAddAndSetNamedValues<object> IExtendable.ExtendedDataValueSetter
        {
            // The field is passed by reference, which lets the helper assign a dictionary when the
            // field is still null.
            [DebuggerStepThrough]
            get { return OptimizedDictionary<object>.GetToAddAndSetNamedValues(ref m_extendedData); }
        }

        #endregion
    }
}

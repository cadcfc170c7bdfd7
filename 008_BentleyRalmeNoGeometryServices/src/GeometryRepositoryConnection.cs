using System;
using Bentley.Collections;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Basic class that refers to an open connection to a Geometry repository.
    /// </summary>
    public abstract class GeometryRepositoryConnection : IExtendable
    {
        private String m_connectionID;
        private OptimizedDictionary<object> m_extendedData;
        private GeometryRepositoryIdentifier m_geometry;

        /// <summary>
        /// Constructor for RepositoryConnection
        /// </summary>
        /// <remarks>
        /// Generates a pseudo-unique ConnectionID for this connection
        /// </remarks>
        /// <param name="identifier">The GeometryRepositoryIdentifier that is conncted to.</param>
        public GeometryRepositoryConnection(GeometryRepositoryIdentifier identifier)
        {
            // The identifier is required and stays fixed for the life of the connection.
            if (identifier == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("identifier"));
            }

            m_geometry = identifier;
            // Each instance gets a fresh GUID, so two connections to the same identifier still
            // have different IDs. ToString returns this value.
            m_connectionID = System.Guid.NewGuid().ToString();
        }

        /// <summary>
        /// Constructor for RepositoryConnection
        /// </summary>
        /// <param name="identifier">The GeometryRepositoryIdentifier that is conncted to.</param>
        /// <param name="extendedData">A dictionary of extended data</param>
        public GeometryRepositoryConnection(GeometryRepositoryIdentifier identifier, OptimizedDictionary<object> extendedData) : this(identifier)
        {
            // extendedData may be null. The one-argument constructor leaves the field null, and
            // the setter passes it by reference.
            m_extendedData = extendedData;
        }

        /// <summary>
        /// Gets the connectionID
        /// </summary>
        public string ConnectionID
        {
            get { return m_connectionID; }
        }

        /// <summary>
        /// Gets the GeometryRepositoryIdentifier that was used to open this connection
        /// </summary>
        public GeometryRepositoryIdentifier GeometryRepositoryIdentifier
        {
            get { return m_geometry; }
        }

        /// <summary>Gets the string representation</summary>
        /// <returns>The connectionID</returns>
        public override string ToString()
        {
            return m_connectionID;
        }

        #region IExtendable Members

        IReadAndRemoveNamedValues<object> IExtendable.ExtendedData
        {
            get { return OptimizedDictionary<object>.GetToReadAndRemoveNamedValues(m_extendedData); }
        }

        IAddAndSetNamedValues<object> IExtendable.ExtendedDataValueSetter
        {
            get { return OptimizedDictionary<object>.GetToAddAndSetNamedValues(ref m_extendedData); }
        }

        #endregion
    }
}

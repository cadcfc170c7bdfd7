using Bentley.GeometryNET;
using Bentley.GeometryNET.Utilities;

using Bentley.RalmeNo.LinearGeometry;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Persistent linear element proxy implementation.	
    /// </summary>
    public abstract class PersistentLinearElementProxy : LinearElementProxy
    {
        /// <summary>
        /// Constructs a persistent proxy.
        /// </summary>
        /// <param name="isPersistent">Hint that this one is persistent</param>
        protected PersistentLinearElementProxy(bool isPersistent)
            : base(isPersistent)
        {
        }

        protected abstract LinearElement GetFromPersistence();

        /// <summary>
        /// Sealed, so every persistent proxy loads its geometry through GetFromPersistence.
        /// </summary>
        protected sealed override LinearElement GetGeometryInternal()
        {
            // Anything loaded from persistence is marked owned before it is handed to the proxy.
            LinearElement element = GetFromPersistence();
            if (null != element)
                element.IsOwned = true;
            return element;
        }
    }

}

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Cache;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.ECObjects.Schema;
using Bentley.Logging;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// The concrete kind of key decides IsObjectSpaceKey; IsUnresolved can only be set by derived
    /// classes.
    /// </summary>
    public abstract class ObjectKey
    {
        /// <summary>
        /// Returns whether or not this is an ObjectKeyInternal key.
        /// </summary>
        public bool IsObjectSpaceKey { get { return this is ObjectKeyInternal; } }

        /// <summary>
        /// Gets a value indicating whether this key is for an unresolved.
        /// </summary>
        public bool IsUnresolved { get; protected set; }
    }
}

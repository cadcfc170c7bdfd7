using System.Collections.Generic;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Exposes additional properties and attached item types as EC instances alongside the object's
    /// own schema properties.
    /// </summary>
    public interface ICustomPropertiesProvider
        {
        /// <summary>
        /// Gets the custom properties.
        /// </summary>
        /// <value>
        /// The custom properties.
        /// </value>
        IECInstance CustomProperties { get; }

        /// <summary>
        /// Gets the item types.
        /// </summary>
        /// <value>
        /// The item types.
        /// </value>
        IEnumerable<IECInstance> ItemTypes { get; }
        }
    }

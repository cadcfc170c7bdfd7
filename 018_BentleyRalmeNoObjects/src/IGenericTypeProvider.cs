using System;

namespace Bentley.RalmeNo.Objects
    {
    public interface IGenericTypeProvider
        {
        /// <summary>
        /// Gets the type of the generic.
        /// </summary>
        /// <value>
        /// The type of the generic.
        /// </value>
        Type GenericType { get; }
        }
    }

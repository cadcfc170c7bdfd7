using System;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// interface to provide extended data
    /// </summary>
    public interface IExtendedDataProvider<Type>
        {
        /// <summary>
        /// Gets the extended data.
        /// </summary>
        Type GetExtendedData();
        }
    }

using System;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// API for an <see cref="IValueProvider"/>.
    /// </summary>
    public interface IValueProviderHandle
        {
        /// <summary>
        /// Get type of <see cref="Provider"/>.
        /// </summary>
        Type ProviderType { get; }

        /// <summary>
        /// Get the provider associated with IValueProviderHandle/IEntryHandle.
        /// </summary>
        IValueProvider Provider { get; }
        }
    }

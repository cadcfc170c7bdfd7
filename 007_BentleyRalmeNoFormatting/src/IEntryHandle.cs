using System;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// API for an entry handle - an interface that provides access an entry/provider pair, without exposing the actual types.
    /// </summary>
    /// <typeparam name="TEntry">Type of entry.</typeparam>
    public interface IEntryHandle<out TEntry> : IValueProviderHandle where TEntry : class 
        {
        /// <summary>
        /// Get type of <see cref="IEntryHandle{TEntry}.Entry"/>.
        /// </summary>
        Type EntryType { get; }

        /// <summary>
        /// Get the entry associated with IEntryHandle/IValueProviderHandle.
        /// </summary>
        TEntry Entry { get; }
        }
    }

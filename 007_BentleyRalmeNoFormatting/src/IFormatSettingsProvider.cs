using System;

using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// This interface defines a set of methods that allow a client application access to the formatting settings provided.
    /// </summary>
    /// <remarks>
    /// For more information on how properties in a class were mananged by a property provider, see <see cref="IValueProvider"/>
    /// </remarks>
    public interface IFormatSettingsProvider
        {
        /// <summary>Gets the <see cref="Guid"/> that identifies the format settings provider.</summary>
        Guid Id { get; }

        /// <summary>
        /// Gets an instance of a settings object that contains the user settings for al class associated with this provider.  
        /// </summary>
        /// <returns>An instance of a settings object.</returns>
        IECInstance GetSettings ( );

        /// <summary>
        /// Gets an instance of the settings object that would be used with <paramref name="model"/>.
        /// </summary>
        /// <param name="model">Model to use - or null, to us application settings.</param>
        /// <returns>An instance of a settings object.</returns>
        IECInstance GetSettings (object model);
        }
    }

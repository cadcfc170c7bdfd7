using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Extends <see cref="IFormatSettingsProvider"/> with access to the preferences schema and class of the settings.
    /// </summary>
    public interface IFormatSettingsProviderExt : IFormatSettingsProvider
        {
        /// <summary>Gets the schema that holds the preferences class.</summary>
        IECSchema PreferencesSchema { get; }

        /// <summary>Gets the class used for the settings instances.</summary>
        IECClass PreferencesClass { get; }

        /// <summary>
        /// Initializes the null properties of a settings instance.
        /// </summary>
        /// <param name="settings">The settings instance to initialize.</param>
        void InitializeSettingsInstanceNullProperties (IECInstance settings);

        /// <summary>
        /// Called when a new design file becomes active.
        /// </summary>
        void NewDesignFile ( );
        }
    }

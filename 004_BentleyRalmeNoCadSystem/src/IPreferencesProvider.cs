using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// Serves preferences for one ECClass. GetDefaultPreferences gives the default instance,
    /// SavePreferences is meant for settings dialog OK handlers, and LoadPreferences loads this
    /// provider's preferences.
    /// </summary>
    public interface IPreferencesProvider
    {
        /// <summary>
        /// Returns the ECClass for this provider
        /// </summary>
        IECClass Class { get; }

        /// <summary>
        /// Returns the Preferences as an <see cref="IECInstance"/>
        /// </summary>
        IECInstance GetPreferences();

        /// <summary>
        /// Returns the default <see cref="IECInstance"/> for this <see cref="IPreferencesProvider"/>
        /// </summary>
        IECInstance GetDefaultPreferences();

        /// <summary>
        /// Saves the <see cref="IECInstance"/> back to whatever storage is being used.
        /// <para />
        /// This is expected to be called on OK handlers of settings dialogs.
        /// </summary>
        void SavePreferences(IECInstance instance);

        /// <summary>
        /// Loads the preferences of this provider.
        /// </summary>
        void LoadPreferences();
    }
}

using System.Collections.Generic;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// Keeps two separate provider lists, one for workspace preferences and one for DGN
    /// preferences. Each list has its own Add, Remove, Get, Save, default and filter methods, and
    /// they are not interchangeable.
    /// </summary>
    public interface IPreferencesManager
    {

        /// <summary>
        /// Adds to the workspace list only. DGN providers go through AddPreferencesProvider.
        /// </summary>
        void AddWorkspacePreferencesProvider(IPreferencesProvider provider);
        /// <summary>
        /// Pass the same provider instance that was added.
        /// </summary>
        void RemoveWorkspacePreferencesProvider(IPreferencesProvider provider);

        /// <summary>
        /// Returns the workspace preferences for currently loaded workspace.
        /// </summary>
        ECInstanceListSet GetWorkspacePreferences();


        /// <summary>
        /// Remembers the current workspace preferences so that they can be restored later.
        /// Used to restore preferences on cancel events.
        /// </summary>
        void RememberWorkspacePreferences();

        /// <summary>
        /// Returns the workspace preferences to the values remembered when
        /// <see cref="RememberWorkspacePreferences"/> was last called.
        /// Used to restore preferences on cancel events.
        /// </summary>
        void RestoreWorkspacePreferences();

        /// <summary>
        /// Causes all workspace preferences to be set to their defaults in the cache.
        /// </summary>
        void DefaultWorkspacePreferences();

        /// <summary>
        /// Returns the workspace preference default value which are set in the current workspace.
        /// </summary>
        ECInstanceListSet GetDefaultWorkspacePreferences();

        /// <summary>
        /// Writes workspace preferences. To back out dialog edits, call
        /// RememberWorkspacePreferences before editing and RestoreWorkspacePreferences on cancel
        /// rather than saving.
        /// </summary>
        void SaveWorkspacePreferences(ECInstanceListSet preferences);


        /// <summary>
        /// Returns a collection of the <see cref="IPreferencesProvider"/> for workspace preferences.
        /// </summary>
        IEnumerable<IPreferencesProvider> WorkspaceProviders { get; }


        /// <summary>
        /// Returns a sorted list of the <see cref="ECFilterList"/> providers for workspace preferences.
        /// </summary>
        ECFilterList GetWorkspaceFilters();



        /// <summary>
        /// Adds a provider for DGN preferences.
        /// </summary>
        /// <param name="provider">Preferences Provider</param>
        void AddPreferencesProvider(IPreferencesProvider provider);

        /// <summary>
        /// Removes a provider from the collection.
        /// </summary>
        /// <param name="provider">Preferences Provider</param>
        void RemovePreferencesProvider(IPreferencesProvider provider);

        /// <summary>
        /// Returns the DGN preferences for currently loaded DGN.
        /// </summary>
        ECInstanceListSet GetPreferences();

        /// <summary>
        /// Gets the default values for the DGN preferences.
        /// </summary>
        ECInstanceListSet GetDefaultPreferences();

        /// <summary>
        /// Saves the DGN preferences.
        /// </summary>
        void SavePreferences(ECInstanceListSet preferences);

        /// <summary>
        /// Restores any changes made to the preferences in the life of this object.
        /// </summary>
        void RestorePreferences();

        /// <summary>
        /// Returns a collection of the <see cref="IPreferencesProvider"/> for DGN preferences.
        /// </summary>
        IEnumerable<IPreferencesProvider> DGNProviders { get; }

        /// <summary>
        /// Returns a sorted list of the <see cref="ECFilterList"/> providers for DGN preferences.
        /// </summary>
        ECFilterList GetDGNFilters();


    }
}

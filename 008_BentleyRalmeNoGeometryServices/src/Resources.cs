using System.Resources;
using System.Globalization;
using Bentley.ECSystem;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Messages that are included in the localized resources of this assembly.  
    /// Example usage: 
    /// Resources.GetLocalizedString(LocalizedStrings.RepositoryFileTypes)
    /// </summary>
    public sealed class Resources
    {
        private const string resourceName = "Bentley.RalmeNo.Geometry.Services.LocalizableStrings";
        /// <summary>
        /// The base name must equal the embedded resource name in this assembly. If it does not,
        /// GetString throws MissingManifestResourceException instead of returning null.
        /// </summary>
        private static System.Resources.ResourceManager s_resourceManager = new System.Resources.ResourceManager(
            resourceName,
            typeof(Resources).Assembly);

        private Resources() { }

        /// <summary>
        /// Gets the resource manager for the current assembly.
        /// </summary>
        public static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                return s_resourceManager;
            }
        }

        /// <summary>
        /// Gets a localized string based on the current UI culture.
        /// </summary>
        /// <param name="key">The key of the id to get a message for.   You can get a key from LocalizedStrings.</param>
        /// <returns>The localized string.  If localization is missing, will return a string in the form XX-&lt;key&gt;-XX.</returns>
        public static string GetLocalizedString(string key)
        {
            // Null or empty keys return an empty string without any lookup.
            if (string.IsNullOrEmpty(key))
            {
                return string.Empty;
            }

            string result = string.Empty;

            result = ResourceManager.GetString(key);

            // If GetString failed to find anything, return a placeholder
            if (result == null)
            {
                // For example, a missing REPOSITORY_FILE_TYPES entry yields
                // "XX-<REPOSITORY_FILE_TYPES>-XX", so the gap shows in the UI instead of an empty
                // label.
                return string.Format(CultureInfo.CurrentCulture, "XX-<{0}>-XX", key);
            }

            return result;
        }
    }
}

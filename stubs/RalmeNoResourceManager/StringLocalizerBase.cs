// Stand-in for the civil engine's string localizer base (Bentley.RalmeNo.ResourceManager.StringLocalizerBase): the
// strings of a derived localizer's table (an embedded .resources of the given name in the given assembly), by key,
// in the current UI culture; a key the table lacks comes back as it is.
using System.Reflection;
using System.Resources;

namespace Bentley.RalmeNo.ResourceManager
{
    public abstract class StringLocalizerBase : IStringLocalizer
    {
        private readonly System.Resources.ResourceManager resources;

        protected StringLocalizerBase(string baseName, Assembly assembly)
        {
            resources = new System.Resources.ResourceManager(baseName, assembly);
        }

        public string GetLocalizedString(string key)
        {
            if (string.IsNullOrEmpty(key))
                return key;
            try
            {
                return resources.GetString(key) ?? key;
            }
            catch (MissingManifestResourceException)
            {
                return key;
            }
        }
    }
}

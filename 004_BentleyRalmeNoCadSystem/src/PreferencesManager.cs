/*
 * Keeps one process-wide list of workspace preferences providers. The manager is created lazily on
 * the first read of Instance and reused afterwards. AddWorkspacePreferencesProvider appends to
 * that list, skipping null and any provider already held.
 */
using System.Collections.Generic;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// Keeps the preferences providers registered for the workspace (each once, in registration order).
    /// </summary>
    public class PreferencesManager
    {
        /// <summary>
        /// Stays null until Instance is first read, and is never reset once set.
        /// </summary>
        private static PreferencesManager s_instance;
        private readonly List<IPreferencesProvider> m_workspaceProviders = new List<IPreferencesProvider>();

        public static PreferencesManager Instance
        {
            get
            {
                // The first read creates the manager; every later read returns that same object.
                if (s_instance == null)
                    s_instance = new PreferencesManager();
                return s_instance;
            }
        }

        public void AddWorkspacePreferencesProvider(IPreferencesProvider provider)
        {
            // Contains compares by the provider's Equals, so a provider equal to one already
            // registered is dropped. Earlier entries keep their positions.
            if (provider != null && !m_workspaceProviders.Contains(provider))
                m_workspaceProviders.Add(provider);
        }
    }
}

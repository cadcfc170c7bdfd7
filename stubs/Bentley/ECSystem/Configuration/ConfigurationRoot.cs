// Stand-in for the host's EC system configuration (Bentley.ECSystem.Configuration.ConfigurationRoot): application settings
// by name, set in the process or read from the program's configuration file.
using System.Collections.Generic;
using System.Configuration;

namespace Bentley.ECSystem.Configuration
{
    public static class ConfigurationRoot
    {
        private static readonly Dictionary<string, string> settings = new Dictionary<string, string>();

        /// <summary>The setting's value; null when it is set nowhere.</summary>
        public static string GetAppSetting(string name)
        {
            lock (settings)
            {
                string value;
                if (settings.TryGetValue(name, out value))
                    return value;
            }
            return ConfigurationManager.AppSettings[name];
        }

        public static void SetAppSetting(string name, string value)
        {
            lock (settings)
                settings[name] = value;
        }
    }
}

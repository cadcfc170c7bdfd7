// Stand-in for the host's Bentley.DgnPlatformNET.ConfigurationVariableMonitor (for the geometry model 009): tells its
// listeners when a configuration variable is defined again (ConfigurationManager.DefineVariable or the "define" key-in).
using System.Collections.Generic;

namespace Bentley.DgnPlatformNET
{
    public delegate void ConfigurationVariableChangedDelegate(string variableName);

    public class ConfigurationVariableMonitor
    {
        private static readonly List<ConfigurationVariableMonitor> s_monitors = new List<ConfigurationVariableMonitor>();

        public ConfigurationVariableMonitor(string variableName)
        {
            VariableName = variableName;
            lock (s_monitors)
                s_monitors.Add(this);
        }

        public string VariableName { get; private set; }

        public event ConfigurationVariableChangedDelegate VariableHasChanged;

        /// <summary>Called by the host when a variable is defined: the monitors of that variable raise their event.</summary>
        internal static void NotifyDefined(string variableName)
        {
            ConfigurationVariableMonitor[] monitors;
            lock (s_monitors)
                monitors = s_monitors.ToArray();
            foreach (ConfigurationVariableMonitor monitor in monitors)
                if (string.Equals(monitor.VariableName, variableName, System.StringComparison.OrdinalIgnoreCase) && monitor.VariableHasChanged != null)
                    monitor.VariableHasChanged(variableName);
        }
    }
}

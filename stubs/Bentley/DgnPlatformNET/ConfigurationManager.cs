// Stand-in for the host's configuration variables (Bentley.DgnPlatformNET.ConfigurationManager), kept in
// HostRuntime.Variables (the host key-in "define NAME value" sets them too).
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public static class ConfigurationManager
    {
        public static bool IsVariableDefined(string name)
        {
            return HostRuntime.Variables.ContainsKey(name);
        }

        /// <summary>Defined with 1, true or on (any case).</summary>
        public static bool IsVariableDefinedAndTrue(string name)
        {
            string value;
            if (!HostRuntime.Variables.TryGetValue(name, out value) || value == null)
                return false;
            value = value.Trim();
            return value == "1" || value.Equals("true", System.StringComparison.OrdinalIgnoreCase) || value.Equals("on", System.StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>The variable's value; empty when it is not defined.</summary>
        public static string GetVariable(string name)
        {
            string value;
            return HostRuntime.Variables.TryGetValue(name, out value) ? value : string.Empty;
        }

        public static StatusInt DefineVariable(string name, string value)
        {
            HostRuntime.Variables[name] = value;
            ConfigurationVariableMonitor.NotifyDefined(name);
            return StatusInt.Success;
        }
    }
}

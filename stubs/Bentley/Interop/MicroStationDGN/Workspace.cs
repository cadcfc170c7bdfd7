// Stand-in for the host's COM workspace object (Bentley.Interop.MicroStationDGN.Workspace): configuration variables
// (HostRuntime.Variables).
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class Workspace : global::MicroStationDGN.Workspace
    {
        public void AddConfigurationVariable(string ConfigurationVariable, string Value, bool Locked = false)
        {
            HostRuntime.Variables[ConfigurationVariable] = Value;
        }

        public bool IsConfigurationVariableDefined(string ConfigurationVariable)
        {
            return HostRuntime.Variables.ContainsKey(ConfigurationVariable);
        }

        /// <summary>The variable's value ("" when undefined); with Expand, $(NAME) references are replaced by their values.</summary>
        public string ConfigurationVariableValue(string ConfigurationVariable, bool Expand = false)
        {
            string value;
            if (!HostRuntime.Variables.TryGetValue(ConfigurationVariable, out value))
                return string.Empty;
            if (Expand)
                foreach (var variable in HostRuntime.Variables)
                    value = value.Replace("$(" + variable.Key + ")", variable.Value);
            return value;
        }
    }
}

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

        /// <summary>The text with each $(NAME) reference replaced by the variable's value ("" when undefined), repeatedly.</summary>
        public string ExpandConfigurationVariable(string Expression)
        {
            string value = Expression ?? string.Empty;
            for (int pass = 0; pass < 16 && value.Contains("$("); pass++)
                value = System.Text.RegularExpressions.Regex.Replace(value, @"\$\(([^)]*)\)", m => ConfigurationVariableValue(m.Groups[1].Value));
            return value;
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

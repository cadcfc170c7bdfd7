using System.Globalization;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo
{
    /// <summary>
    /// The civil engine's named settings: the host's configuration variables, read by name (the parts in
    /// Bentley.RalmeNo's namespaces call it unqualified).
    /// </summary>
    public static class NamedSettings
    {
        public static bool IsVariableDefined(string name)
        {
            return ConfigurationManager.IsVariableDefined(name);
        }

        /// <summary>The variable's value; empty when it is not defined.</summary>
        public static string GetVariable(string name)
        {
            return ConfigurationManager.GetVariable(name);
        }

        /// <summary>The variable's value with each $(NAME) in it replaced by that variable's expanded value.</summary>
        public static string GetExpandedVariable(string name)
        {
            return Expand(ConfigurationManager.GetVariable(name), 0);
        }

        private static string Expand(string value, int depth)
        {
            if (string.IsNullOrEmpty(value) || depth > 32)
                return value;
            return System.Text.RegularExpressions.Regex.Replace(value, @"\$\(([^)]+)\)",
                m => Expand(ConfigurationManager.GetVariable(m.Groups[1].Value), depth + 1));
        }

        /// <summary>The variable's value as a distance; the default when it is not defined or not a number.</summary>
        public static double GetDistanceConfigVariableValue(string name, double defaultValue)
        {
            double value;
            return double.TryParse(ConfigurationManager.GetVariable(name), NumberStyles.Float, CultureInfo.InvariantCulture, out value)
                ? value : defaultValue;
        }
    }
}

// Stand-in for the host's parameter definition of a parametric cell (Bentley.DgnPlatformNET.ParameterDefinition): the
// parameter's label, the access string of its value in a placed cell's parameters, and its default value.
namespace Bentley.DgnPlatformNET
{
    public class ParameterDefinition
    {
        internal ParameterDefinition(string label, double defaultValue)
        {
            DisplayLabel = label;
            AccessString = label;
            DefaultValue = defaultValue;
        }

        public string DisplayLabel { get; }

        public string AccessString { get; }

        internal double DefaultValue { get; }
    }
}

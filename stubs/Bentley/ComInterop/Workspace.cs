// Stand-in for the host's COM workspace under the interop's older namespace (MicroStationDGN.Workspace): configuration
// variables; Bentley.Interop.MicroStationDGN.Workspace implements it.
namespace MicroStationDGN
{
    public interface Workspace
    {
        string ConfigurationVariableValue(string ConfigurationVariable, bool Expand = false);
        void AddConfigurationVariable(string ConfigurationVariable, string Value, bool Locked = false);
    }
}

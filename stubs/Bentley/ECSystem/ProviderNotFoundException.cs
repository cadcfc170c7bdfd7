// Stand-in for the host's exception for a plug-in no provider is registered for (Bentley.ECSystem.ProviderNotFoundException).
namespace Bentley.ECSystem
{
    public class ProviderNotFoundException : System.Exception
    {
        public ProviderNotFoundException(string pluginID, string message)
            : base(message + " (" + pluginID + ")")
        {
            PluginID = pluginID;
        }

        public ProviderNotFoundException(string pluginID)
            : this(pluginID, "No provider is registered for the plug-in")
        {
        }

        public string PluginID { get; }
    }
}

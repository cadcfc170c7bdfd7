// Stand-in for the host's identifier of an EC plug-in (Bentley.ECSystem.ECPluginIdentifier): its id, display name and
// version.
namespace Bentley.ECSystem
{
    public class ECPluginIdentifier
    {
        public ECPluginIdentifier(string pluginID, string displayName, int versionMajor, int versionMinor)
        {
            ECPluginID = pluginID;
            DisplayName = displayName;
            VersionMajor = versionMajor;
            VersionMinor = versionMinor;
        }

        public string ECPluginID { get; }
        public string DisplayName { get; }
        public int VersionMajor { get; }
        public int VersionMinor { get; }
    }
}

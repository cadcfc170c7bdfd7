// Stand-in for the host's identifier of an EC repository (Bentley.ECSystem.Repository.RepositoryIdentifier): the plug-in
// that serves it and its location.
namespace Bentley.ECSystem.Repository
{
    public class RepositoryIdentifier
    {
        public RepositoryIdentifier(string pluginID, string location)
        {
            ECPluginID = pluginID;
            Location = location;
        }

        public string ECPluginID { get; }
        public string Location { get; }
    }
}

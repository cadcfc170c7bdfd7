// Stand-in for the host's description of a repository's connection (Bentley.ECSystem.Repository.ConnectionFormatInfo):
// how its location is browsed, the file filter and its fields.
namespace Bentley.ECSystem.Repository
{
    public class ConnectionFormatInfo
    {
        public enum LocationBrowsingType
        {
            None = 0,
            File = 1,
            Folder = 2,
        }

        public LocationBrowsingType LocationBrowsing { get; set; }
        public string FileFilter { get; set; }
        public ConnectionFormatFieldInfo[] Fields { get; set; }
    }
}

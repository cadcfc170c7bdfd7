// Stand-in for the host's line style map entries (Bentley.DgnPlatformNET.LsMapEntriesCollection); the stand-in's files
// hold no custom line styles.
namespace Bentley.DgnPlatformNET
{
    public class LsMapEntriesCollection
    {
        internal LsMapEntriesCollection() { }
    }
}

// Stand-in for the host's system line style map (Bentley.DgnPlatformNET.LsSystemMap).
namespace Bentley.DgnPlatformNET
{
    public class LsSystemMap
    {
        private LsSystemMap() { }

        public static LsSystemMap GetSystemMap()
        {
            return new LsSystemMap();
        }

        public LsMapEntriesCollection GetLsMapEntries()
        {
            return new LsMapEntriesCollection();
        }
    }
}

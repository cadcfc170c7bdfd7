// Stand-in host key-in "active level filter <name>" ("all levels" for none): sets the level display's filter.
namespace Bentley.Host.Keyins
{
    internal static class LevelFilterKeyins
    {
        [HostKeyin("active level filter")]
        private static void ActiveLevelFilter(string unparsed)
        {
            ActiveSettings.LevelFilter = unparsed.Length == 0 ? "all levels" : unparsed;
            HostRuntime.Print("Active level filter: " + ActiveSettings.LevelFilter);
        }
    }
}

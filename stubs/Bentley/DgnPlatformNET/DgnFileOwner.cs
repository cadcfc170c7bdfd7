// Stand-in for the host's owning handle of a design file (Bentley.DgnPlatformNET.DgnFileOwner), as DgnFile.Create
// returns it.
namespace Bentley.DgnPlatformNET
{
    public class DgnFileOwner
    {
        internal DgnFileOwner(DgnFile file)
        {
            DgnFile = file;
        }

        public DgnFile DgnFile { get; }
    }
}

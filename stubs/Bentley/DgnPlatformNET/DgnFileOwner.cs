// Stand-in for the host's owning handle of a design file (Bentley.DgnPlatformNET.DgnFileOwner), as DgnFile.Create
// returns it; disposing it releases the file.
namespace Bentley.DgnPlatformNET
{
    public class DgnFileOwner : System.IDisposable
    {
        internal DgnFileOwner(DgnFile file)
        {
            DgnFile = file;
        }

        public DgnFile DgnFile { get; }

        public void Dispose()
        {
            DgnFile.Release();
        }
    }
}

// Stand-in for the host's document (Bentley.DgnPlatformNET.DgnDocument): the path of a local design file (disposing it
// lets go of nothing more).
namespace Bentley.DgnPlatformNET
{
    public class DgnDocument : System.IDisposable
    {
        private DgnDocument(string fileName)
        {
            FileName = fileName;
        }

        public string FileName { get; }

        public static DgnDocument CreateForLocalFile(string fileName)
        {
            return new DgnDocument(fileName);
        }

        public void Dispose()
        {
        }
    }
}

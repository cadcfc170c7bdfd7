// Stand-in for the host's document (Bentley.DgnPlatformNET.DgnDocument): the path of a local design file.
namespace Bentley.DgnPlatformNET
{
    public class DgnDocument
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
    }
}

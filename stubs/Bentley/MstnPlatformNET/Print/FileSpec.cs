// Stand-in for the host's print API file specification (Bentley.MstnPlatformNET.Print.FileSpec): the full path of a
// file a print set reads from or writes to.
namespace Bentley.MstnPlatformNET.Print
{
    public class FileSpec
    {
        public FileSpec(string fileName)
        {
            DisplayFullName = System.IO.Path.GetFullPath(fileName);
        }

        public FileSpec(Bentley.DgnPlatformNET.DgnDocument document) : this(document.FileName)
        {
        }

        public string DisplayFullName { get; }
    }
}

// Stand-in for the host's entry of a cell library listing (Bentley.MstnPlatformNET.CellLibraryInfo): one cell (a model of the
// attached cell library) by name, and the library file holding it.
using Bentley.DgnPlatformNET;

namespace Bentley.MstnPlatformNET
{
    public class CellLibraryInfo
    {
        internal CellLibraryInfo(string name, DgnFile file)
        {
            Name = name;
            File = file;
        }

        public string Name { get; }

        public DgnFile File { get; }
    }
}

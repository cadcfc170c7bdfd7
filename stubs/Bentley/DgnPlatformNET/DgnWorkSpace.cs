// Stand-in for the host's work space (Bentley.DgnPlatformNET.DgnWorkSpace): a named work space, its work sets folder.
namespace Bentley.DgnPlatformNET
{
    public class DgnWorkSpace
    {
        internal DgnWorkSpace(string name, string workSetsFolder)
        {
            Name = name;
            WorkSetsFolder = workSetsFolder;
        }

        public string Name { get; }

        internal string WorkSetsFolder { get; }
    }
}

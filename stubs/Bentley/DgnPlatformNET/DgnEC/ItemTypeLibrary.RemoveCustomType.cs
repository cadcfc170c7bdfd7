// Stand-in for the host's ItemTypeLibrary.RemoveCustomType (216_Signals drops a leftover "Struct" type before making it
// anew): the custom type leaves the library.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class ItemTypeLibrary
    {
        internal DgnFile File
        {
            get { return file; }
        }

        public bool RemoveCustomType(CustomType customType)
        {
            return customTypes.Remove(customType);
        }
    }
}

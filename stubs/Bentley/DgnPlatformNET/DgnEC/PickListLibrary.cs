// Stand-in for the host's pick list library of a design file (Bentley.DgnPlatformNET.DgnEC.PickListLibrary): pick lists
// made in it are stored in the file, when it is saved to it, as the file property "PickList:<name>" (values by line).
using System.Collections.Generic;
using System.Linq;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public class PickListLibrary
    {
        internal const string Prefix = "PickList:";
        private readonly List<PickList> pickLists = new List<PickList>();

        private PickListLibrary() { }

        public static PickListLibrary Create()
        {
            return new PickListLibrary();
        }

        public PickList AddPickList(string name, DgnFile file)
        {
            PickList pickList = new PickList(name);
            pickLists.RemoveAll(p => p.Name == name);
            pickLists.Add(pickList);
            return pickList;
        }

        /// <summary>Stores the library's pick lists in the file (replacing lists of their names).</summary>
        public static bool SavePickListLibToDgn(DgnFile file, PickListLibrary library, bool updateExisting)
        {
            if (file == null || file.Data == null || library == null)
                return false;
            foreach (PickList pickList in library.pickLists)
                file.Data.Properties[Prefix + pickList.Name] = string.Join("\n", pickList.Values);
            return true;
        }
    }
}

// Stand-in for the civil engine's ItemTypeManager (namespace Bentley.RalmeNo.Objects), which no part declares: gives the
// EC instance of an item type, found by library and item type name in the active design file's item type libraries (the
// host stand-in's). The instance's class is named after the item type, with one string property for each of its
// properties; null when the library or the item type is not in the file.
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.MstnPlatformNET;

namespace Bentley.RalmeNo.Objects
{
    public sealed class ItemTypeManager
    {
        private static ItemTypeManager s_instance;

        private ItemTypeManager()
        {
        }

        public static ItemTypeManager Instance
        {
            get
            {
                if (s_instance == null)
                    s_instance = new ItemTypeManager();
                return s_instance;
            }
        }

        public IECInstance GetItemTypeECInstance(string libraryName, string itemTypeName)
        {
            DgnFile file = Session.Instance.GetActiveDgnFile();
            if (file == null || string.IsNullOrEmpty(libraryName) || string.IsNullOrEmpty(itemTypeName))
                return null;
            ItemTypeLibrary library = ItemTypeLibrary.FindByName(libraryName, file);
            if (library == null)
                return null;
            foreach (ItemType itemType in library.ItemTypes)
            {
                if (itemType.Name != itemTypeName)
                    continue;
                var ecClass = new ECClass(itemType.Name);
                foreach (CustomProperty property in itemType.Properties)
                    ecClass.Add(new ECProperty(property.Name, Bentley.ECObjects.ECObjects.StringType));
                return ecClass.CreateInstance();
            }
            return null;
        }
    }
}

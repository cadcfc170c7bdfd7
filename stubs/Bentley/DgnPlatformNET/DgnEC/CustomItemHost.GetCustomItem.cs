// Stand-in for the host's CustomItemHost.GetCustomItem: the item of the named item type (of the named library in the
// element's file, else the active file) applied to the element, or null. An item applied here keeps its values on the
// element ("Type.Property" values): the element holds the item when it holds a value of one of the type's properties.
using System.Linq;
using Bentley.MstnPlatformNET;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class CustomItemHost
    {
        public IDgnECInstance GetCustomItem(string libraryName, string itemTypeName)
        {
            if (element == null) return null;
            DgnFile file = element.DgnModel?.GetDgnFile() ?? Session.Instance.GetActiveDgnFile();
            ItemType itemType = ItemTypeLibrary.FindByName(libraryName, file)?.GetItemTypeByName(itemTypeName);
            if (itemType == null) return null;
            bool applied = itemType.Properties.Any(p => element.Data.Values.ContainsKey(itemType.Name + "." + p.Name));
            return applied ? new CustomItemInstance(element, itemType) : null;
        }
    }
}

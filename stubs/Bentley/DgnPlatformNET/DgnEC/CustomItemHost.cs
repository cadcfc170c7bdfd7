// Stand-in for the host's item-type holder of an element (Bentley.DgnPlatformNET.DgnEC.CustomItemHost): ApplyCustomItem
// attaches an item type and gives its instance, whose values (defaults first) are kept on the element as
// "<item type>.<property>" values when written.
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class CustomItemHost
    {
        private readonly Element element;

        public CustomItemHost(Element element, bool scheduleChanges)
        {
            this.element = element;
        }

        public IDgnECInstance ApplyCustomItem(ItemType itemType)
        {
            if (itemType == null || element == null) return null;
            CustomItemInstance instance = new CustomItemInstance(element, itemType);
            instance.WriteChanges();
            return instance;
        }
    }
}

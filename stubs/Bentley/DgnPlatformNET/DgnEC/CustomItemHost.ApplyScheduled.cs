// Stand-in for the host's CustomItemHost.ApplyCustomItem(itemType, scheduleChanges), for 194_ORDGeotechnicalTools: the
// item type applied as ApplyCustomItem(itemType) does (its values kept on the element at once).
namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class CustomItemHost
    {
        public IDgnECInstance ApplyCustomItem(ItemType itemType, bool scheduleChanges)
        {
            return ApplyCustomItem(itemType);
        }
    }
}

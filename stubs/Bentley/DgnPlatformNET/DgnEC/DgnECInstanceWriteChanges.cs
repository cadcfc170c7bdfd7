// Stand-in for the host's IDgnECInstance.WriteChanges (an extension here, as parts implement the interface themselves):
// an item type instance keeps its values on its element; other instances have nothing to write.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public static class DgnECInstanceWriteChanges
    {
        public static StatusInt WriteChanges(this IDgnECInstance instance)
        {
            CustomItemInstance item = instance as CustomItemInstance;
            return item == null ? StatusInt.Success : item.WriteChanges();
        }
    }
}

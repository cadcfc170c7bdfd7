// Stand-in for the host's abstract-UI display item (Bentley.EC.AbstractUI.AUIDisplayItem), for 019's navigator roots:
// an item a selection control shows, over an EC instance.
using Bentley.ECObjects.Instance;

namespace Bentley.EC.AbstractUI
{
    public class AUIDisplayItem
    {
        public AUIDisplayItem(IECInstance instance)
        {
            IECInstance = instance;
        }

        public IECInstance IECInstance { get; }
    }
}

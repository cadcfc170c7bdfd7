// Stand-in for the host's array value as a collection (System.Collections.ICollection), for 197_PavementMarkingTool,
// which counts an item type's struct array so: its values in order.
namespace Bentley.Host.EC
{
    public sealed partial class HostECArrayValue
    {
        bool System.Collections.ICollection.IsSynchronized
        {
            get { return false; }
        }

        object System.Collections.ICollection.SyncRoot
        {
            get { return items; }
        }

        void System.Collections.ICollection.CopyTo(System.Array array, int index)
        {
            ((System.Collections.ICollection)items).CopyTo(array, index);
        }
    }
}

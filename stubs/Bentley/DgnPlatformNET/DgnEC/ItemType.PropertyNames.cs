// Stand-in for the host's ItemType.IsPropertyNameUsed and RemoveProperty (099_BraviLia adds label properties an older
// library lacks and drops renamed ones): whether a property of the type has the name, and the property taken out of the
// type (what its items held under it stays on the elements until they are rewritten).
using System.Linq;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class ItemType
    {
        public bool IsPropertyNameUsed(string name)
        {
            return properties.Any(p => p.Name == name);
        }

        public bool RemoveProperty(CustomProperty property)
        {
            return properties.Remove(property);
        }
    }
}

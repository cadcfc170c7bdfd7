using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>An item type named by object settings: its library and name, and the instance holding its values (if any).</summary>
    public class ItemTypeInfo
    {
        public ItemTypeInfo(string library, string name, IECInstance instance)
        {
            Library = library;
            Name = name;
            ECInstance = instance;
        }

        public string Library { get; private set; }

        public string Name { get; private set; }

        public IECInstance ECInstance { get; private set; }
    }
}

// Stand-in for the host's item type library custom types (Bentley.DgnPlatformNET.DgnEC.ItemTypeLibrary.AddCustomType,
// GetCustomTypeByName): kept with the library.
using System.Collections.Generic;
using System.Linq;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class ItemTypeLibrary
    {
        private readonly List<CustomType> customTypes = new List<CustomType>();

        public CustomType AddCustomType(string name)
        {
            CustomType customType = new CustomType(name);
            customTypes.Add(customType);
            return customType;
        }

        public CustomType GetCustomTypeByName(string name)
        {
            return customTypes.FirstOrDefault(t => t.Name == name);
        }
    }
}

// Stand-in for the host's item type (Bentley.DgnPlatformNET.DgnEC.ItemType): a named list of custom properties in a library.
using System.Collections.Generic;
using System.Linq;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public class ItemType
    {
        private readonly List<CustomProperty> properties = new List<CustomProperty>();

        internal ItemType(string name, ItemTypeLibrary library)
        {
            Name = name;
            Library = library;
        }

        public string Name { get; }
        public ItemTypeLibrary Library { get; }

        public IEnumerable<CustomProperty> Properties
        {
            get { return properties; }
        }

        public CustomProperty AddProperty(string name)
        {
            CustomProperty property = new CustomProperty(name);
            properties.Add(property);
            return property;
        }

        public CustomProperty GetPropertyByName(string name)
        {
            return properties.FirstOrDefault(p => p.Name == name);
        }
    }
}

// Stand-in for the host's item type library custom (struct) type (Bentley.DgnPlatformNET.DgnEC.CustomType): a named
// list of properties that a Custom property's values have.
using System.Collections.Generic;
using System.Linq;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public class CustomType
    {
        private readonly List<CustomProperty> properties = new List<CustomProperty>();

        internal CustomType(string name)
        {
            Name = name;
        }

        public string Name { get; }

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

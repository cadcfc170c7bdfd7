// Stand-in for the host's item type (Bentley.DgnPlatformNET.DgnEC.ItemType): a named list of custom properties in a library
// (enumerated in order); once its library is written, the EC class of its schema.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class ItemType : IEnumerable<CustomProperty>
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

        public IEnumerator<CustomProperty> GetEnumerator()
        {
            return properties.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>The EC class of the item type in its library's schema (set when the library is written).</summary>
        internal Bentley.ECObjects.Schema.ECClass EcClass { get; set; }

        /// <summary>A new EC class of the item type's properties (double, integer or string; struct values and arrays).</summary>
        internal Bentley.ECObjects.Schema.ECClass CreateEcClass()
        {
            Bentley.ECObjects.Schema.ECClass ecClass = new Bentley.ECObjects.Schema.ECClass(Name);
            foreach (CustomProperty property in properties)
                ecClass.Add(EcPropertyOf(property));
            return ecClass;
        }
    }
}

using System.Collections.Generic;

namespace ItemTypesTools
{
    /// <summary>
    /// Item type properties of an element, by property name, under the item type's name
    /// </summary>
    public class ItemPropertyCollection : Dictionary<string, object>
    {
        /// <summary>
        /// Item type name
        /// </summary>
        public string Name { get; }

        public ItemPropertyCollection(string name)
        {
            Name = name;
        }
    }
}

// Stand-in for the host's item type instance on an element (the IDgnECInstance that CustomItemHost.ApplyCustomItem gives):
// an EC instance of the item type's properties; WriteChanges keeps its values on the element.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public sealed partial class CustomItemInstance : IDgnECInstance
    {
        /// <summary>Listeners of value changes (the stand-in tells only a lightweight instance's listeners).</summary>
        public event ECPropertyValueChangedHandler ECPropertyValueChanged;

        private readonly Element element;
        private readonly ItemType itemType;
        private readonly IECInstance values;

        internal CustomItemInstance(Element element, ItemType itemType)
        {
            this.element = element;
            this.itemType = itemType;
            ECClass ecClass = itemType.EcClass ?? itemType.CreateEcClass();
            values = ecClass.CreateInstance();
            foreach (CustomProperty property in itemType.Properties)
            {
                string stored;
                if (property.IsArray)
                    LoadArray(property);
                else
                    values.GetPropertyValue(property.Name).NativeValue =
                        element.Data.Values.TryGetValue(itemType.Name + "." + property.Name, out stored) ? stored : property.DefaultValue;
            }
        }

        /// <summary>The element the item type is attached to.</summary>
        public Element Element
        {
            get { return element; }
        }

        public IECClass ClassDefinition
        {
            get { return values.ClassDefinition; }
        }

        public IECPropertyValue this[string propertyName]
        {
            get { return Resolve(propertyName) ?? values[propertyName]; }
        }

        public IECPropertyValue GetPropertyValue(string propertyName)
        {
            return Resolve(propertyName);
        }

        public IEnumerator<IECPropertyValue> GetEnumerator()
        {
            return itemType.Properties.Select(p => values.GetPropertyValue(p.Name)).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>Keeps the values on the element.</summary>
        public StatusInt WriteChanges()
        {
            return WriteTo(element);
        }

        /// <summary>Keeps the values on that element (an array by its members).</summary>
        internal StatusInt WriteTo(Element target)
        {
            foreach (CustomProperty property in itemType.Properties)
            {
                IECPropertyValue value = values.GetPropertyValue(property.Name);
                if (property.IsArray)
                    SaveArray(target.Data, property);
                else
                    target.Data.Values[itemType.Name + "." + property.Name] = value.IsNull ? "" : value.StringValue;
            }
            return StatusInt.Success;
        }
    }
}

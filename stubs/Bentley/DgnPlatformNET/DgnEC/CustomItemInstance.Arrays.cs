// Stand-in for the host's access strings and arrays of an item type instance (216_Signals keeps a signal's pay items in
// a struct array and reads them as "PayItems[1].PayItemNumber"): a value found by such an access string; an array kept on
// the element as "<item type>.<array>" = its count and "<item type>.<array>[i].<member>" = a member's value.
using System.Globalization;
using System.Linq;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public sealed partial class CustomItemInstance
    {
        /// <summary>The value at "Name", "Name[i]", "Name[i].Member" or "Struct.Member"; null when there is none.</summary>
        private IECPropertyValue Resolve(string accessString)
        {
            IECPropertyValue value = null;
            foreach (string part in accessString.Split('.'))
            {
                string name = part;
                int index = -1;
                int open = part.IndexOf('[');
                if (open > 0 && part.EndsWith("]"))
                {
                    name = part.Substring(0, open);
                    if (!int.TryParse(part.Substring(open + 1, part.Length - open - 2), NumberStyles.Integer, CultureInfo.InvariantCulture, out index))
                        return null;
                }
                if (value == null)
                    value = values.GetPropertyValue(name);
                else
                {
                    IECStructValue structValue = value as IECStructValue;
                    if (structValue == null || ((ECObjects.Schema.IECClass)structValue.Type)[name] == null)
                        return null;
                    value = structValue[name];
                }
                if (value == null)
                    return null;
                if (index >= 0)
                {
                    IECArrayValue array = value as IECArrayValue;
                    if (array == null || index >= array.Count)
                        return null;
                    value = array[index];
                }
            }
            return value;
        }

        private string Key(CustomProperty property)
        {
            return itemType.Name + "." + property.Name;
        }

        /// <summary>Fills the array from the values the element keeps.</summary>
        private void LoadArray(CustomProperty property)
        {
            string stored;
            int count;
            if (!element.Data.Values.TryGetValue(Key(property), out stored) || !int.TryParse(stored, out count))
                return;
            IECArrayValue array = (IECArrayValue)values.GetPropertyValue(property.Name);
            for (int i = 0; i < count; i++)
            {
                IECPropertyValue item = array.Add();
                string prefix = Key(property) + "[" + i.ToString(CultureInfo.InvariantCulture) + "]";
                IECStructValue structValue = item as IECStructValue;
                if (structValue == null)
                {
                    if (element.Data.Values.TryGetValue(prefix, out stored))
                        item.NativeValue = stored;
                    continue;
                }
                foreach (CustomProperty member in property.CustomType.Properties)
                    if (element.Data.Values.TryGetValue(prefix + "." + member.Name, out stored) && stored.Length > 0)
                        structValue[member.Name].NativeValue = stored;
            }
        }

        /// <summary>Keeps the array on the element: its count and its members' values (replacing what was kept).</summary>
        private void SaveArray(ElementData target, CustomProperty property)
        {
            string prefix = Key(property) + "[";
            foreach (string key in target.Values.Keys.Where(k => k.StartsWith(prefix)).ToList())
                target.Values.Remove(key);
            IECArrayValue array = (IECArrayValue)values.GetPropertyValue(property.Name);
            target.Values[Key(property)] = array.Count.ToString(CultureInfo.InvariantCulture);
            for (int i = 0; i < array.Count; i++)
            {
                string itemKey = prefix + i.ToString(CultureInfo.InvariantCulture) + "]";
                IECStructValue structValue = array[i] as IECStructValue;
                if (structValue == null)
                    target.Values[itemKey] = array[i].IsNull ? "" : array[i].StringValue;
                else
                    foreach (CustomProperty member in property.CustomType.Properties)
                    {
                        IECPropertyValue value = structValue[member.Name];
                        target.Values[itemKey + "." + member.Name] = value.IsNull ? "" : value.StringValue;
                    }
            }
        }

        /// <summary>Takes the item type's values off that element.</summary>
        internal StatusInt RemoveFrom(Element target)
        {
            string prefix = itemType.Name + ".";
            foreach (string key in target.Data.Values.Keys.Where(k => k.StartsWith(prefix)).ToList())
                target.Data.Values.Remove(key);
            return StatusInt.Success;
        }
    }
}

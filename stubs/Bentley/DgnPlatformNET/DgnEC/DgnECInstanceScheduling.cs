// Stand-in for the host's scheduled instance changes and instance access (IDgnECInstance.ScheduleChanges, ScheduleDelete,
// GetOrCreateStructArray, FindPropertyValue with its five arguments, GetEnumerator(includeNull, includeArrays); 216_Signals
// attaches, detaches and reads its items and parametric-cell parameters so): an item instance's values go onto (or come
// off) the element given, to be kept when that element is written; a parametric cell's parameters go onto the cell.
using System.Collections.Generic;
using System.Linq;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public static class DgnECInstanceScheduling
    {
        extension(IDgnECInstance instance)
        {
            public StatusInt ScheduleChanges(Element element)
            {
                CustomItemInstance item = instance as CustomItemInstance;
                if (item != null)
                    return item.WriteTo(element);
                ParametricCellParameters parameters = instance as ParametricCellParameters;
                return parameters != null ? parameters.WriteTo(element) : StatusInt.Error;
            }

            public StatusInt ScheduleDelete(Element element)
            {
                CustomItemInstance item = instance as CustomItemInstance;
                return item != null ? item.RemoveFrom(element) : StatusInt.Error;
            }

            /// <summary>The array at the access string (the stand-in's arrays exist as soon as they are read).</summary>
            public IECArrayValue GetOrCreateStructArray(string accessString)
            {
                return instance[accessString] as IECArrayValue;
            }

            /// <summary>The value at the access string; null when there is none.</summary>
            public IECPropertyValue FindPropertyValue(string accessString, bool includeNull, bool includeArrays, bool createIfMissing, bool includeReadOnly)
            {
                return instance.GetPropertyValue(accessString);
            }

            /// <summary>The instance's values, with each array's members after the array when includeArrays is set.</summary>
            public IEnumerator<IECPropertyValue> GetEnumerator(bool includeNull, bool includeArrays)
            {
                List<IECPropertyValue> all = new List<IECPropertyValue>();
                foreach (IECPropertyValue value in (IEnumerable<IECPropertyValue>)instance)
                {
                    if (!includeNull && value.IsNull)
                        continue;
                    all.Add(value);
                    IECArrayValue array = value as IECArrayValue;
                    if (includeArrays && array != null)
                        all.AddRange(array.Cast<IECPropertyValue>());
                }
                return all.GetEnumerator();
            }
        }
    }
}

// Stand-in for the values an EC value holds (IECPropertyValue.ContainedValues in Bentley.ECObjects.Instance): an array's
// members, a struct's values by its class's properties, none for a primitive value; a value container and a sequence.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public sealed class ECValueList : IECValueContainer, IEnumerable<IECPropertyValue>
    {
        private readonly List<IECPropertyValue> values;

        private ECValueList(IEnumerable<IECPropertyValue> values)
        {
            this.values = values.Where(v => v != null).ToList();
        }

        public static ECValueList Of(IECPropertyValue value)
        {
            IECArrayValue array = value as IECArrayValue;
            if (array != null)
                return new ECValueList(Enumerable.Range(0, array.Count).Select(i => array[i]));
            IECStructValue structValue = value as IECStructValue;
            IECClass structClass = value.Type as IECClass;
            if (structValue != null && structClass != null)
                return new ECValueList(structClass.Select(p => structValue[p.Name]));
            return new ECValueList(Enumerable.Empty<IECPropertyValue>());
        }

        public int Count
        {
            get { return values.Count; }
        }

        /// <summary>The value of the named member (a struct's property); null when none has that name.</summary>
        public IECPropertyValue this[string propertyName]
        {
            get { return values.FirstOrDefault(v => v != null && v.Property != null && v.Property.Name == propertyName); }
        }

        public IEnumerator<IECPropertyValue> GetEnumerator()
        {
            return values.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}

// Stand-in for the host's comparison of two EC instances (Bentley.ECObjects.Instance.ECInstanceDifferences): the
// properties whose values differ (by name, in the first instance's class).
using System.Collections.Generic;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECInstanceDifferences
    {
        private ECInstanceDifferences(List<string> propertyNames)
        {
            PropertyNames = propertyNames;
        }

        /// <summary>Names of the properties whose values differ.</summary>
        public List<string> PropertyNames { get; }

        public bool IsEmpty
        {
            get { return PropertyNames.Count == 0; }
        }

        public static ECInstanceDifferences GetInstanceDifferences(IECInstance first, IECInstance second)
        {
            List<string> names = new List<string>();
            foreach (IECProperty property in first.ClassDefinition)
            {
                IECPropertyValue a = first.GetPropertyValue(property.Name);
                IECPropertyValue b = second.GetPropertyValue(property.Name);
                object va = a == null || a.IsNull ? null : a.NativeValue;
                object vb = b == null || b.IsNull ? null : b.NativeValue;
                if (!Equals(va, vb))
                    names.Add(property.Name);
            }
            return new ECInstanceDifferences(names);
        }
    }
}

// Stand-in for what the host's DGN EC instances that hold values of their own (a parametric cell's parameters, a design
// file's or model's own properties) have in common: an instance of their own class holding the values, read by property
// name or in the class's order.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public abstract class HostDgnECValueInstance : IDgnECInstance
    {
        /// <summary>Listeners of value changes (the stand-in tells only a lightweight instance's listeners).</summary>
        public event ECPropertyValueChangedHandler ECPropertyValueChanged;

        /// <summary>The values, set by the derived class's constructor.</summary>
        private protected IECInstance values;

        public abstract Bentley.DgnPlatformNET.Elements.Element Element { get; }

        public IECClass ClassDefinition
        {
            get { return values.ClassDefinition; }
        }

        public IECPropertyValue this[string propertyName]
        {
            get { return values[propertyName]; }
        }

        public IECPropertyValue GetPropertyValue(string propertyName)
        {
            return values.GetPropertyValue(propertyName);
        }

        public IEnumerator<IECPropertyValue> GetEnumerator()
        {
            return ClassDefinition.Select(p => values.GetPropertyValue(p.Name)).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}

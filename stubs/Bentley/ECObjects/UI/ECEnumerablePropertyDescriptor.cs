// Stand-in for the host's property pane descriptor of one property across several instances
// (Bentley.ECObjects.UI.ECEnumerablePropertyDescriptor): the values it covers, in order; its value is the first one's.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.UI
{
    public class ECEnumerablePropertyDescriptor : PropertyDescriptor, IEnumerable<IECPropertyValue>, IECPropertyPropertyDescriptor
    {
        private readonly List<IECPropertyValue> values;

        public ECEnumerablePropertyDescriptor(string name, IEnumerable<IECPropertyValue> values)
            : base(name, null)
        {
            this.values = new List<IECPropertyValue>(values);
        }

        public override Type ComponentType
        {
            get { return typeof(IECInstance); }
        }

        public override bool IsReadOnly
        {
            get { return false; }
        }

        public override Type PropertyType
        {
            get { return typeof(object); }
        }

        public override bool CanResetValue(object component)
        {
            return false;
        }

        public override object GetValue(object component)
        {
            return values.Count == 0 || values[0].IsNull ? null : values[0].NativeValue;
        }

        public override void ResetValue(object component)
        {
        }

        /// <summary>Sets the value on every value the descriptor covers.</summary>
        public override void SetValue(object component, object value)
        {
            foreach (IECPropertyValue propertyValue in values)
                propertyValue.NativeValue = value;
        }

        public override bool ShouldSerializeValue(object component)
        {
            return false;
        }

        /// <summary>The property of the values the descriptor covers (the first value's); null when it covers none.</summary>
        public Bentley.ECObjects.Schema.IECProperty ECProperty
        {
            get { return values.Count == 0 ? null : values[0].Property; }
        }

        /// <summary>The access strings of the values the descriptor covers.</summary>
        public IEnumerable<string> GetAccessStrings()
        {
            foreach (IECPropertyValue value in values)
                yield return value.AccessString;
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

// Stand-in for the host's lightweight instance (Bentley.ECObjects.Lightweight.LightweightInstance): an instance whose
// values its property types read from and write to the caller's object (InstanceData), telling its listeners of each
// changed value and array count.
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public abstract partial class LightweightInstance : IECInstance, IECLightweightContainer
    {
        public virtual IECClass ClassDefinition { get; }

        public virtual object InstanceData { get; set; }

        public abstract IECPropertyValue this[string propertyName] { get; }

        public abstract IECPropertyValue GetPropertyValue(string propertyName);

        /// <summary>Raised after a value of the instance changed.</summary>
        public event ECPropertyValueChangedHandler ECPropertyValueChanged;

        public virtual void OnECPropertyValueChanged(IECPropertyValue propertyValue)
        {
            ECPropertyValueChangedHandler handler = ECPropertyValueChanged;
            if (handler != null)
                handler(this, new ECPropertyValueChangedEventArgs(propertyValue));
        }

        public virtual void OnECArrayCountChanged(IECArrayValue arrayValue)
        {
            OnECPropertyValueChanged(arrayValue);
        }
    }
}

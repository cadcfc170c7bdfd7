// Stand-in for the host's EC instance (Bentley.ECObjects.Instance.IECInstance): values of its class's properties.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public interface IECInstance : IECValueContainer
    {
        IECClass ClassDefinition { get; }

        /// <summary>The value of that property (a null value when unset); throws when the class has no such property.</summary>
        IECPropertyValue this[string propertyName] { get; }

        /// <summary>The value of that property; null when the class has no such property.</summary>
        IECPropertyValue GetPropertyValue(string propertyName);

        /// <summary>Raised after a value of the instance changed.</summary>
        event ECPropertyValueChangedHandler ECPropertyValueChanged;
    }
}

// Stand-in for the host's EC property value (Bentley.ECObjects.Instance.IECPropertyValue).
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public interface IECPropertyValue : IECValue
    {
        IECProperty Property { get; }
        IECInstance Instance { get; }
        /// <summary>The property's name as the instance is asked for it.</summary>
        string AccessString { get; }
        bool IsNull { get; }
        object NativeValue { get; set; }
        int IntValue { get; set; }
        double DoubleValue { get; set; }
        string StringValue { get; set; }
        /// <summary>The value as XML text; null when the value is null.</summary>
        string XmlStringValue { get; }
        /// <summary>The property's type.</summary>
        IECType Type { get; }
        /// <summary>What holds the value: its instance, or the struct or array value it is a member of.</summary>
        IECValueContainer Container { get; }
        /// <summary>The value's index in its array; -1 for a value that is no array member.</summary>
        int ArrayIndex { get; }
        /// <summary>The values this one holds: an array's members, a struct's values; none for a primitive.</summary>
        ECValueList ContainedValues { get; }
    }
}

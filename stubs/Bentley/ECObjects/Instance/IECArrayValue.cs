// Stand-in for the host's array value (Bentley.ECObjects.Instance.IECArrayValue): the values of an array property, in
// order; Add appends a new (null, or empty struct) value.
namespace Bentley.ECObjects.Instance
{
    public interface IECArrayValue : IECPropertyValue, IECValueContainer, System.Collections.Generic.IEnumerable<IECPropertyValue>
    {
        int Count { get; }

        IECPropertyValue this[int index] { get; }

        IECPropertyValue Add();
    }
}

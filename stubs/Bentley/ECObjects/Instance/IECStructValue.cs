// Stand-in for the host's struct value (Bentley.ECObjects.Instance.IECStructValue): the value of a struct property,
// holding a value for each property of its class.
namespace Bentley.ECObjects.Instance
{
    public interface IECStructValue : IECPropertyValue, IECValueContainer
    {
        IECPropertyValue this[string propertyName] { get; }
    }
}

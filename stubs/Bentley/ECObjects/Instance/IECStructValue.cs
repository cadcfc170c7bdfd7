// Stand-in for the host's struct value (Bentley.ECObjects.Instance.IECStructValue): the value of a struct property,
// holding a value for each property of its class.
namespace Bentley.ECObjects.Instance
{
    public interface IECStructValue : IECPropertyValue
    {
        IECPropertyValue this[string propertyName] { get; }
    }
}

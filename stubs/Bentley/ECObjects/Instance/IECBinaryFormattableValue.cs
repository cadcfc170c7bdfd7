// Stand-in for the host's value with a binary form (Bentley.ECObjects.Instance.IECBinaryFormattableValue).
namespace Bentley.ECObjects.Instance
{
    public interface IECBinaryFormattableValue
    {
        byte[] ByteArrayValue { get; set; }
    }
}

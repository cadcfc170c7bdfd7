// Stand-in for the host's EC value contract (Bentley.ECObjects.Instance.IECValue): a value read and written natively.
namespace Bentley.ECObjects.Instance
{
    public interface IECValue
    {
        object NativeValue { get; set; }
    }
}

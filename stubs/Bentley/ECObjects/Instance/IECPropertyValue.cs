// Stand-in for the host's EC property value (Bentley.ECObjects.Instance.IECPropertyValue).
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public interface IECPropertyValue
    {
        IECProperty Property { get; }
        IECInstance Instance { get; }
        bool IsNull { get; }
        object NativeValue { get; set; }
        int IntValue { get; set; }
        double DoubleValue { get; set; }
        string StringValue { get; set; }
    }
}

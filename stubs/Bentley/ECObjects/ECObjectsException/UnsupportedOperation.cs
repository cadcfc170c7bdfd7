// Stand-in for the host's EC exception (Bentley.ECObjects.ECObjectsException.UnsupportedOperation).
namespace Bentley.ECObjects.ECObjectsException
{
    public class UnsupportedOperation : System.NotSupportedException
    {
        public UnsupportedOperation(string operation)
            : base("Unsupported operation: " + operation)
        {
        }
    }
}

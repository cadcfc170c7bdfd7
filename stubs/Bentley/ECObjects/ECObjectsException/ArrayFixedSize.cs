// Stand-in for the host's EC exception (Bentley.ECObjects.ECObjectsException.ArrayFixedSize).
namespace Bentley.ECObjects.ECObjectsException
{
    public class ArrayFixedSize : System.InvalidOperationException
    {
        public ArrayFixedSize(string arrayName)
            : base("The array " + arrayName + " has a fixed size")
        {
        }
    }
}

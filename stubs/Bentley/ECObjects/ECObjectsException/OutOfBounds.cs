// Stand-in for the host's EC exception (Bentley.ECObjects.ECObjectsException.OutOfBounds).
namespace Bentley.ECObjects.ECObjectsException
{
    public class OutOfBounds : System.ArgumentOutOfRangeException
    {
        public OutOfBounds(int index, string arrayName)
            : base(arrayName, "Index " + index + " is out of the bounds of " + arrayName)
        {
        }
    }
}

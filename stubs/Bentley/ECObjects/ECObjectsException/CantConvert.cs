// Stand-in for the host's EC exception (Bentley.ECObjects.ECObjectsException.CantConvert): a value of one type that
// cannot be taken as another.
namespace Bentley.ECObjects.ECObjectsException
{
    public class CantConvert : System.InvalidCastException
    {
        public CantConvert(string fromType, string toType)
            : base("Cannot convert " + fromType + " to " + toType)
        {
            FromType = fromType;
            ToType = toType;
        }

        public string FromType { get; }
        public string ToType { get; }
    }
}

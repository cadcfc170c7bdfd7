// Stand-in for the host's EC exception for a bad argument (Bentley.ECObjects.ECObjectsException.ArgumentError): the
// message key, the argument and what it should have been.
namespace Bentley.ECObjects.ECObjectsException
{
    public class ArgumentError : System.ArgumentException
    {
        public ArgumentError(string messageKey, string argumentName)
            : base(messageKey, argumentName)
        {
        }

        public ArgumentError(string messageKey, string argumentName, string expected)
            : base(messageKey + " (" + expected + ")", argumentName)
        {
        }
    }
}

// Stand-in for the host's EC exceptions (Bentley.ECObjects.ECObjectsException): the base of the exceptions EC objects
// raise, holding the particular ones as nested classes (ECObjectsException.ReadOnly, .CantConvert, ...).
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects
{
    public class ECObjectsException : System.Exception
    {
        public ECObjectsException(string message)
            : base(message)
        {
        }

        public class ReadOnly : ECObjectsException
        {
            public ReadOnly(IECPropertyValue propertyValue)
                : base("The value of " + (propertyValue == null || propertyValue.Property == null ? "the property" : propertyValue.Property.Name) + " is read-only")
            {
                PropertyValue = propertyValue;
            }

            public IECPropertyValue PropertyValue { get; }
        }

        public class CantConvert : ECObjectsException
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

        public class UnsupportedOperation : ECObjectsException
        {
            public UnsupportedOperation(string operation)
                : base("Unsupported operation: " + operation)
            {
            }
        }

        public class ArrayFixedSize : ECObjectsException
        {
            public ArrayFixedSize(string arrayName)
                : base("The array " + arrayName + " has a fixed size")
            {
            }
        }

        public class OutOfBounds : System.ArgumentOutOfRangeException
        {
            public OutOfBounds(int index, string arrayName)
                : base(arrayName, "Index " + index + " is out of the bounds of " + arrayName)
            {
            }
        }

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
}

// Stand-in for the host's EC exception (Bentley.ECObjects.ECObjectsException.ReadOnly): a value that cannot be set.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.ECObjectsException
{
    public class ReadOnly : System.InvalidOperationException
    {
        public ReadOnly(IECPropertyValue propertyValue)
            : base("The value of " + (propertyValue == null || propertyValue.Property == null ? "the property" : propertyValue.Property.Name) + " is read-only")
        {
            PropertyValue = propertyValue;
        }

        public IECPropertyValue PropertyValue { get; }
    }
}

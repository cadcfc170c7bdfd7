// Stand-in for the host's making of an instance's values: a struct value for a struct property, an array value for an
// array property, a typed value otherwise.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public static class HostECValues
    {
        public static IECPropertyValue Create(IECInstance instance, IECProperty property)
        {
            ECArrayProperty array = property as ECArrayProperty;
            if (array != null)
                return new HostECArrayValue(instance, array);
            IECClass structClass = property.Type as IECClass;
            if (structClass != null)
                return new HostECStructValue(instance, property, structClass);
            return new HostECPropertyValue(instance, property);
        }
    }
}

// Stand-in for the host's maker of a pane descriptor for one EC value (Bentley.ECObjects.UI.ECPropertyDescriptorFactory):
// a descriptor named after the value's access string that covers that value alone.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.UI
{
    public static class ECPropertyDescriptorFactory
    {
        public static System.ComponentModel.PropertyDescriptor GetPropertyDescriptor(IECPropertyValue propertyValue)
        {
            return new ECEnumerablePropertyDescriptor(propertyValue.AccessString, new[] { propertyValue });
        }
    }
}

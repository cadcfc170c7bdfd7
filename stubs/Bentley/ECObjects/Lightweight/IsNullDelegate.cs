// Stand-in for the host's null check of a lightweight property value (Bentley.ECObjects.Lightweight.IsNullDelegate),
// asked with the instance's own data and the property's data.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public delegate LWIsNullReturnValue IsNullDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);
}

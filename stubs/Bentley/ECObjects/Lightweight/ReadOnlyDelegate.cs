// Stand-in for the host's read-only check of a lightweight property value (Bentley.ECObjects.Lightweight.ReadOnlyDelegate).
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public delegate bool ReadOnlyDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);
}

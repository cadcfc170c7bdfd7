// Stand-in for the host's IDgnECInstance.FindPropertyValue with three flags and RemoveValue (099_BraviLia reads a
// post's pay item and drops a renamed property's value): the value at the access string (null when there is none),
// and the value made null, so the item keeps nothing under it when it is written.
using Bentley.ECObjects.Instance;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public static class DgnECInstanceValues
    {
        extension(IDgnECInstance instance)
        {
            public IECPropertyValue FindPropertyValue(string accessString, bool includeNull, bool includeArrays, bool createIfMissing)
            {
                return instance.GetPropertyValue(accessString);
            }

            public void RemoveValue(IECPropertyValue value)
            {
                if (value != null)
                    value.NativeValue = null;
            }
        }
    }
}

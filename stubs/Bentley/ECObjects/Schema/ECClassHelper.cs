// Stand-in for the host's class helper (Bentley.ECObjects.Schema.ECClassHelper): a property by access string, through
// struct members ("Struct.Member") and base classes.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Schema
{
    public static class ECClassHelper
    {
        public static IECProperty FindProperty(IECClass ecClass, string accessString)
        {
            string[] parts = accessString.Split('.');
            IECProperty property = null;
            IECClass current = ecClass;
            foreach (string part in parts)
            {
                if (current == null)
                    return null;
                property = current.FindProperty(part);
                if (property == null)
                    return null;
                current = property.Type as IECClass;
            }
            return property;
        }
    }
}

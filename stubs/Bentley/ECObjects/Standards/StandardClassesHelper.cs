// Stand-in for the host's standard classes (Bentley.ECObjects.Standards.StandardClassesHelper), for 019's presentation
// relationships: AnyClass, the class of the standard classes schema a relationship end names to take any class.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Standards
{
    public static class StandardClassesHelper
    {
        private static IECClass anyClass;

        public static IECClass AnyClass
        {
            get
            {
                if (anyClass == null)
                {
                    ECSchema schema = new ECSchema("Bentley_Standard_Classes", 1, 0, "bsm");
                    ECClass ecClass = new ECClass("AnyClass");
                    schema.AddClass(ecClass);
                    anyClass = ecClass;
                }
                return anyClass;
            }
        }
    }
}

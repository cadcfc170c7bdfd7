// Stand-in for the host's standard EC schemas (Bentley.ECObjects.Standards.StandardSchemas): the standard custom
// attribute schema with the attribute classes the parts create instances of.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Standards
{
    public static class StandardSchemas
    {
        private static IECSchema customAttributes;

        public static IECSchema Bentley_Standard_CustomAttributes
        {
            get
            {
                if (customAttributes == null)
                {
                    ECSchema schema = new ECSchema("Bentley_Standard_CustomAttributes", 1, 0, "bsca");
                    ECClass options = new ECClass("DgnECRelationshipOptions") { IsCustomAttribute = true, IsDomainClass = false };
                    options.Add(new ECProperty("PointerPersistence", ECObjects.IntegerType));
                    options.Add(new ECProperty("BidirectionallyTraversable", ECObjects.BooleanType));
                    options.Add(new ECProperty("SameFileDifferentModelBackPointer", ECObjects.BooleanType));
                    options.Add(new ECProperty("UseNewLocalKeyPersistence", ECObjects.BooleanType));
                    schema.AddClass(options);
                    ECClass display = new ECClass("DisplayOptions") { IsCustomAttribute = true, IsDomainClass = false };
                    display.Add(new ECProperty("Hidden", ECObjects.BooleanType));
                    schema.AddClass(display);
                    customAttributes = schema;
                }
                return customAttributes;
            }
        }
    }
}

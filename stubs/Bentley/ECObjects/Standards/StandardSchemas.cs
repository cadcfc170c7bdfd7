// Stand-in for the host's standard EC schemas (Bentley.ECObjects.Standards.StandardSchemas): the standard custom
// attribute schema with the attribute classes the parts create instances of, and the editor custom attribute schema
// (EditorCustomAttributes: the extended type "ExtendType" with its "Standard" kind, and the "HideProperty" marker),
// which the host's standard schema locater always finds (ECObjects.LocateSchema falls back to Find).
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Standards
{
    public static class StandardSchemas
    {
        private static IECSchema customAttributes;
        private static IECSchema editorCustomAttributes;

        public static IECSchema EditorCustomAttributes
        {
            get
            {
                if (editorCustomAttributes == null)
                {
                    ECSchema schema = new ECSchema("EditorCustomAttributes", 1, 0, "beca");
                    ECClass extendType = new ECClass("ExtendType") { IsCustomAttribute = true, IsDomainClass = false };
                    extendType.Add(new ECProperty("Standard", ECObjects.IntegerType));
                    schema.AddClass(extendType);
                    schema.AddClass(new ECClass("HideProperty") { IsCustomAttribute = true, IsDomainClass = false });
                    editorCustomAttributes = schema;
                }
                return editorCustomAttributes;
            }
        }

        /// <summary>The standard schema of that name; null when it is none of them.</summary>
        public static IECSchema Find(string schemaName)
        {
            if (schemaName == "EditorCustomAttributes")
                return EditorCustomAttributes;
            if (schemaName == "Bentley_Standard_CustomAttributes")
                return Bentley_Standard_CustomAttributes;
            return null;
        }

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

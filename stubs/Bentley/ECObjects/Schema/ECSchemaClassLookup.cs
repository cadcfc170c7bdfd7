// Stand-in for the host's class lookup of a schema over its references (IECSchema.GetClass in
// Bentley.ECObjects.Schema), given as an extension so schema classes need no new member: the stand-in's schemas keep no
// references, so the class is looked up in the schema itself.
namespace Bentley.ECObjects.Schema
{
    public static class ECSchemaClassLookup
    {
        public static IECClass GetClass(this IECSchema schema, string className)
        {
            return GetClass(schema, className, SchemaReferenceSearchType.None);
        }

        public static IECClass GetClass(this IECSchema schema, string className, SchemaReferenceSearchType searchType)
        {
            return schema == null ? null : schema[className];
        }
    }
}

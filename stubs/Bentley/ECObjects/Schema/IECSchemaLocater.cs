// Stand-in for the host's schema locater (Bentley.ECObjects.Schema.IECSchemaLocater), registered with
// Bentley.ECObjects.ECObjects.AddSchemaLocater.
namespace Bentley.ECObjects.Schema
{
    public interface IECSchemaLocater
    {
        IECSchema LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context);

        int GetPriority(object context);
    }
}

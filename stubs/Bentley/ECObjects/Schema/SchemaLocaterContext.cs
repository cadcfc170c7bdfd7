// Stand-in for the host's schema locating context (Bentley.ECObjects.Schema.SchemaLocaterContext), for 019: a context
// handed to ECObjects.LocateSchema that is asked for the schema before the registered locaters.
namespace Bentley.ECObjects.Schema
{
    public abstract class SchemaLocaterContext
    {
        public abstract IECSchema LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType);
    }
}

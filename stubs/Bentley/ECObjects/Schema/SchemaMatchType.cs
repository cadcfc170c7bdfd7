// Stand-in for the host's schema version matching rules (Bentley.ECObjects.Schema.SchemaMatchType).
namespace Bentley.ECObjects.Schema
{
    public enum SchemaMatchType
    {
        Identical,
        Exact,
        LatestCompatible,
        Latest,
    }
}

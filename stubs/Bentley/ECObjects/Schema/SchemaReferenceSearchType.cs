// Stand-in for the host's extent of a class search over schema references (Bentley.ECObjects.Schema.SchemaReferenceSearchType).
namespace Bentley.ECObjects.Schema
{
    public enum SchemaReferenceSearchType
    {
        None = 0,
        AllReferences = 1,
    }
}

// Stand-in for the civil engine's native Bentley.Cif.SDK.ImportedEntitiesCollection: an opaque native object that the managed SDK facade
// (010_BentleyRalmeNo) points at; the functions over it are native and declared without bodies in 010's Module1.
namespace Bentley.Cif.SDK
{
    public struct ImportedEntitiesCollection
    {
    }
}

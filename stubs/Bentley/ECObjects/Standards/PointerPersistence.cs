// Stand-in for the host's kinds of persisting a relationship's pointer to the other end
// (Bentley.ECObjects.Standards.PointerPersistence).
namespace Bentley.ECObjects.Standards
{
    public enum PointerPersistence
    {
        GuidOnly = 0,
        FileLocal = 1,
    }
}

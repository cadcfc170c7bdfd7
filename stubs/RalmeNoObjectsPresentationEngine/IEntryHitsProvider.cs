// Stand-in for the civil engine's entry hits provider (Bentley.RalmeNo.Objects.IEntryHitsProvider; declared by no
// part): what an object handler may offer for locating entries; 019's handlers offer none (null).
namespace Bentley.RalmeNo.Objects
{
    public interface IEntryHitsProvider
    {
    }
}

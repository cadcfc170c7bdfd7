// Stand-in for the civil engine's native Bentley::Cif::SDK::ConsensusItem: the opaque native item every managed SDK
// wrapper (Bentley.RalmeNo.SDK.ConsensusItem and its subclasses) points at.
namespace Bentley.Cif.SDK
{
    public struct ConsensusItem
    {
    }
}

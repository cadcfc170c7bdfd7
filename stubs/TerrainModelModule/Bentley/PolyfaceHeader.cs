// Stand-in for the geometry engine's native Bentley::PolyfaceHeader as the terrain module class points at it: an opaque native
// object.
namespace Bentley
{
    public struct PolyfaceHeader
    {
    }
}

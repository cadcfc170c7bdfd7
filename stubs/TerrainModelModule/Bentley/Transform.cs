// Stand-in for the geometry engine's native Bentley::Transform as the terrain module class points at it: an opaque native
// object.
namespace Bentley
{
    public struct Transform
    {
    }
}

// Stand-in for the civil engine's native Bentley::IRefCounted: the reference-counted base the native links are released
// through; an opaque native object.
namespace Bentley
{
    public struct IRefCounted
    {
    }
}

// Stand-in for the civil engine's native Bentley::ReleaseMarshaller: an opaque native object that the managed
// wrappers only point at (it releases native objects on the engine's thread).
namespace Bentley
{
    public struct ReleaseMarshaller
    {
    }
}

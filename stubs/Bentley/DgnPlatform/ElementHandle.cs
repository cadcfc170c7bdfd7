// Stand-in for the host's native Bentley::DgnPlatform::ElementHandle: an opaque native object that the civil SDK facade (010)
// points at through its natives; nothing managed reads it.
namespace Bentley.DgnPlatform
{
    public struct ElementHandle
    {
    }
}

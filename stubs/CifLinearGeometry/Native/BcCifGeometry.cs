// Stand-in for the civil engine's native BcCifGeometry (Bentley.Cif.Common): an opaque native object the managed
// geometry names but does not call.
namespace Bentley.Cif.Common
{
    public struct BcCifGeometry
    {
    }
}

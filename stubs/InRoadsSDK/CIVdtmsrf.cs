// Stand-in for the legacy civil SDK's native record CIVdtmsrf (namespace Bentley.InRoads.Sdk): an opaque native object the SDK points at.
namespace Bentley.InRoads.Sdk
{
    public struct CIVdtmsrf
    {
    }
}

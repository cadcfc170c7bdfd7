// Stand-in for the host's native ReprojectionSettings (Bentley.GeoCoordinates.ReprojectionSettings): an opaque native object that managed wrappers
// only point at; its work is done in native code, which cannot be had here.
namespace Bentley.GeoCoordinates
{
    public struct ReprojectionSettings
    {
    }
}

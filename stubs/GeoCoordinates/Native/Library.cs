// Stand-in for the host's native coordinate system library (Bentley.GeoCoordinates.Library): an opaque native object
// that managed wrappers only point at.
namespace Bentley.GeoCoordinates
{
    public struct Library
    {
    }
}

// The namespace Common.MicroStation, which PlaceMastArmAssembly imports and no copy of the shared library declares:
// nothing is used from it; this empty marker only lets the namespace exist.
namespace Common.MicroStation
{
    internal static class NamespaceMarker
    {
    }
}

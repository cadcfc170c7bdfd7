// Stand-in for the host's internal EC namespace (Bentley.Internal.MicroStation.DgnEC), which 204 imports without calling
// anything in it; this type only makes the namespace exist.
namespace Bentley.Internal.MicroStation.DgnEC
{
    public static class DgnECNamespace
    {
    }
}

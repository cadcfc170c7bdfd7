// Stand-in for the host's namespace Bentley.MicroStation.WPF, which 216_Signals' WPF controls import without calling anything in
// it; this type only makes the namespace exist.
namespace Bentley.MicroStation.WPF
{
    public static class MicroStationWpfNamespace
    {
    }
}

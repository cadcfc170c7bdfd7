// Stand-in for the host's COM interface InterpolationCurve under the interop's older namespace, named by
// 121_MicroStationDGN's InterpolationCurveClass; no part calls a member of it.
namespace MicroStationDGN
{
    public interface InterpolationCurve : _InterpolationCurve
    {
    }
}

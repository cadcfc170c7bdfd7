// Stand-in for the host's COM element interface under the interop's older namespace (MicroStationDGN.Element); the
// stand-in's element objects implement it. No part calls a member of it.
namespace MicroStationDGN
{
    public interface Element : _Element
    {
    }
}

// Stand-in for the host's COM element interface under the interop's older namespace (MicroStationDGN.Element); the
// stand-in's element objects implement it. No part calls a member of it.
namespace MicroStationDGN
{
    public interface Element : _Element
    {
        // What 222_SuperSection asks of an element (the stand-in's element objects answer under both names).
        Bentley.Interop.MicroStationDGN.Level Level { get; set; }
        bool IsCellElement();
        bool IsDimensionElement();
        bool IsTextNodeElement();
        Bentley.Interop.MicroStationDGN.Range3d Range { get; }
    }
}

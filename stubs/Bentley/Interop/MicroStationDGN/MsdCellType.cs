// Stand-in for the host's COM cell type enumeration (Bentley.Interop.MicroStationDGN.MsdCellType): the names the parts
// use.
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdCellType
    {
        Graphic = 1,
        Menu = 2,
        Point = 7,
    }
}

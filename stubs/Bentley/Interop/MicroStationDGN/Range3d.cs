// Stand-in for the host's COM range structure (Bentley.Interop.MicroStationDGN.Range3d): low and high corners in
// master units.
namespace Bentley.Interop.MicroStationDGN
{
    public partial struct Range3d
    {
        public Point3d Low;
        public Point3d High;
    }
}

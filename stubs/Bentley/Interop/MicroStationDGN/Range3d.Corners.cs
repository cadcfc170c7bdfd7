// Stand-in for the host's COM range and point (Bentley.Interop.MicroStationDGN): a point from its coordinates and a
// range from its two corners, as 104's sign panel (linked in 099_BraviLia, where they stand for AutoCAD's extents and
// point) makes an empty range.
namespace Bentley.Interop.MicroStationDGN
{
    public partial struct Point3d
    {
        public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
    }

    public partial struct Range3d
    {
        public Range3d(Point3d low, Point3d high) { Low = low; High = high; }
    }
}

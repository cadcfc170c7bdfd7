// Stand-in for the host's COM rotation matrix record under the interop's older namespace (MicroStationDGN.Matrix3d):
// three rows.
namespace MicroStationDGN
{
    public struct Matrix3d
    {
        public Point3d RowX;
        public Point3d RowY;
        public Point3d RowZ;
    }
}

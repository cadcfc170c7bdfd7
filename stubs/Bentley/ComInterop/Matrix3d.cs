// Stand-in for the host's COM rotation matrix record under the interop's older namespace (MicroStationDGN.Matrix3d):
// three rows.
namespace MicroStationDGN
{
    public struct Matrix3d
    {
        public Point3d RowX;
        public Point3d RowY;
        public Point3d RowZ;

        // The same matrix record as the newer namespace's.
        public static implicit operator Bentley.Interop.MicroStationDGN.Matrix3d(Matrix3d m)
        {
            return new Bentley.Interop.MicroStationDGN.Matrix3d { RowX = m.RowX, RowY = m.RowY, RowZ = m.RowZ };
        }

        public static implicit operator Matrix3d(Bentley.Interop.MicroStationDGN.Matrix3d m)
        {
            return new Matrix3d { RowX = m.RowX, RowY = m.RowY, RowZ = m.RowZ };
        }
    }
}

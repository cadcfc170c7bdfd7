// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application): CreateCellElement2 with the
// rotation passed by value, as COM lets a caller pass a by-reference argument (160 passes Matrix3dIdentity()).
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        internal CellElement CreateCellElement2(string CellName, ref Point3d Origin, ref Point3d Scale, bool TrueScale, Matrix3d Rotation)
        {
            return CreateCellElement2(CellName, ref Origin, ref Scale, TrueScale, ref Rotation);
        }
    }
}

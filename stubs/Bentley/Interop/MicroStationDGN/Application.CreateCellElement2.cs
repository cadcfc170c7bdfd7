// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application): CreateCellElement2 with the
// rotation passed by value, as COM lets a caller pass a by-reference argument (160 passes Matrix3dIdentity()). Generic, so
// that Visual Basic callers (which pass by reference anyway) still see one applicable non-generic overload.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        internal CellElement CreateCellElement2<TMatrix>(string CellName, ref Point3d Origin, ref Point3d Scale, bool TrueScale, TMatrix Rotation) where TMatrix : struct
        {
            Matrix3d rotation = (Matrix3d)(object)Rotation;
            return CreateCellElement2(CellName, ref Origin, ref Scale, TrueScale, ref rotation);
        }
    }
}

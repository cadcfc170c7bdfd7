// Stand-in for the host's COM CellElement.RotateAboutZ(ref pivot, radians) (216_Signals turns its signal cell so): the
// element object's turn about the pivot.
namespace Bentley.Interop.MicroStationDGN
{
    internal partial interface CellElement
    {
        void RotateAboutZ(ref Point3d Pivot, double Radians);
    }
}

// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application): Point3dFromXYZ, a point of its
// three coordinates.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public Point3d Point3dFromXYZ(double X, double Y, double Z)
        {
            return new Point3d { X = X, Y = Y, Z = Z };
        }
    }
}

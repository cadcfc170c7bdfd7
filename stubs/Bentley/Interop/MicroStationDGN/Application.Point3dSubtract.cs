// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application): Point3dSubtract, the difference
// of two points.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public Point3d Point3dSubtract(ref Point3d Point1, ref Point3d Point2)
        {
            return new Point3d { X = Point1.X - Point2.X, Y = Point1.Y - Point2.Y, Z = Point1.Z - Point2.Z };
        }
    }
}

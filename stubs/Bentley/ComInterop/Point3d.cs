// Stand-in for the host's COM point record under the interop's older namespace (MicroStationDGN.Point3d).
namespace MicroStationDGN
{
    public struct Point3d
    {
        public double X;
        public double Y;
        public double Z;

        // The same point record as the newer namespace's (the stand-in's COM objects take and give that one).
        public static implicit operator Bentley.Interop.MicroStationDGN.Point3d(Point3d p)
        {
            return new Bentley.Interop.MicroStationDGN.Point3d { X = p.X, Y = p.Y, Z = p.Z };
        }

        public static implicit operator Point3d(Bentley.Interop.MicroStationDGN.Point3d p)
        {
            return new Point3d { X = p.X, Y = p.Y, Z = p.Z };
        }
    }
}

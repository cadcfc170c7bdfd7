// Stand-in for Autodesk.Civil.DatabaseServices.CogoPoint: a civil survey point at an easting, northing and
// elevation.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class CogoPoint : Entity
    {
        private Point3d location;

        public Point3d Location { get => location; set { RecordChange(); location = value; } }
        [AutodeskHost.HostTransient] public double Easting => location.X;
        [AutodeskHost.HostTransient] public double Northing => location.Y;
        [AutodeskHost.HostTransient] public double Elevation => location.Z;
    }
}

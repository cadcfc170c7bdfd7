// Stand-in for Autodesk.Civil.DatabaseServices.PointInMem: a station, offset and elevation held in memory.
namespace Autodesk.Civil.DatabaseServices
{
    public class PointInMem : IPoint
    {
        public double Station { get; set; }
        public double Offset { get; set; }
        public double Elevation { get; set; }
    }
}

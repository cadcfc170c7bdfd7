// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline2d.Length (see Polyline2d.cs): the length along the
// polyline, start to end.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Polyline2d
    {
        public double Length => GetDistanceAtParameter(EndParam);
    }
}

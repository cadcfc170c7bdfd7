// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline.Length: the length along all its segments.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Polyline
    {
        public double Length => GetDistanceAtParameter(EndParam);
    }
}

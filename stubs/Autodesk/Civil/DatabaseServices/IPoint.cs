// Stand-in for Autodesk.Civil.DatabaseServices.IPoint: a point of a cross section (offset and elevation).
namespace Autodesk.Civil.DatabaseServices
{
    public interface IPoint
    {
        double Station { get; }
        double Offset { get; }
        double Elevation { get; }
    }
}
